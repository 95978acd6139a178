' Runs TIN-based geometry operations for callers that pass in file names, tolerances and a parent
' window handle, and returns an integer status. Each public function optionally builds a frmRun
' progress window centred over the parent window, creates a clsTin, then builds a triangulation
' from an input file (CreateTin, CreateTin2, CreateTin3) or loads one (ReadESRITin). It then runs
' one output step on that same object, such as writing a TIN, hulls, Thiessen polygons, nodes or
' edges. Each function then closes the progress window, calls CleanUp and forces a garbage
' collection. Any exception is reported through DialogHelper.ErrHandler and turned into
' RET_ERR_SPECIFYERR; tiBuildPolygonsP uses clsTopology in place of clsTin.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows
Imports System.Runtime.InteropServices
Imports SelleNex.ETModules
Imports App.GraphicElements


Namespace SelleNex
Public Module runTIN
    ''' <summary>
    ''' GetDesktopWindow from user32, with the handle returned as Integer; tiGetFormXY falls back to
    ''' it when the caller passes no parent handle.
    ''' </summary>
    Private Declare Function getdesktopwindow Lib "user32.dll" Alias "GetDesktopWindow" () As Integer
    ''' <summary>
    ''' Returns through formX and formY the top-left screen position that centres a 306 by 222
    ''' progress form over the window hWnd, or over the desktop when hWnd is zero.
    ''' </summary>
    Private Sub tiGetFormXY(ByVal hWnd As Integer, ByRef formX As Integer, ByRef formY As Integer)
        Dim lReturn As Int32
        Dim typRECT As RuntimeFlags.Rect
        Dim midX As Int32
        Dim midY As Int32

        ' A zero handle means the caller gave no parent, so the form is centred on the whole
        ' desktop window instead.
        If hWnd = 0 Then hWnd = getdesktopwindow()

        'NOTE: HERE, THE WIDTH AND HEIGHT OF PROGRESS WINDOW WILL BE CONSTANT!
        lReturn = ArcMapHelper.GetWindowRect(hWnd, typRECT)

        ' The centre is the midpoint of the rectangle edges, using integer division; for Left 0
        ' and Right 1920 this gives midX 960.
        midX = (typRECT.Left + typRECT.Right) \ 2
        midY = (typRECT.Top + typRECT.Bottom) \ 2

        ' Half the form size is subtracted so the form's centre lands on the window centre: with
        ' midX 960 and midY 540, formX is 960 - 153 = 807 and formY is 540 - 111 = 429.
        formX = midX - (306 \ 2)
        formY = midY - (222 \ 2)
    End Sub

    ''' <summary>
    ''' Builds a TIN from binFileName using tolerance dFuzzy and writes it to sOutFName. breakType
    ''' selects between the plain build and the CreateTin3 build that also takes STR_POINT and the
    ''' break type. bP asks for a progress window and hW is the window it is centred on. The result
    ''' is the status from the last step that ran, or RET_ERR_SPECIFYERR after an exception.
    ''' </summary>
    Public Function tiCreateESRITin(ByVal binFileName As String, ByVal sOutFName As String, _
                                ByVal dFuzzy As Double, ByVal breakType As String, _
                                ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            ' Starting from Nothing lets runs without progress pass Nothing to every clsTin call,
            ' and lets the Catch block tell whether a window needs closing.
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_CREATETIN
            End If

            clsTheTin = New SelleNex.clsTin

            ' An empty breakType means no break features, so the simpler CreateTin build is used;
            ' any other value is passed straight to CreateTin3.
            If breakType = String.Empty Then
                tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            Else
                tiEr = clsTheTin.CreateTin3(binFileName, dFuzzy, STR_POINT, breakType, myProgress)
            End If

            ' A negative status from the build step lets the write step run. Zero or a positive
            ' value skips the write and is returned unchanged, so CreateTin returning -1 leads to
            ' writeTin, while 3 is returned as 3.
            If tiEr < 0 Then
                tiEr = clsTheTin.writeTin(sOutFName, myProgress)
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            ' CleanUp runs after the progress window is closed; on an exception the Catch does both.
            rv = clsTheTin.CleanUp()
            ' The collection runs after CleanUp, so objects released by CleanUp can be reclaimed
            ' before control returns to the caller.
            GC.Collect()
            tiCreateESRITin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_CREATEESRITINERR
            ' The progress window exists only if bP was True and construction got that far, so it
            ' is closed and disposed only when the reference is set.
            If Not myProgress Is Nothing Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            ' CleanUp is also run on the error path when a clsTin was created, so its state is
            ' released even when a build or write step throws.
            If Not clsTheTin Is Nothing Then rv = clsTheTin.CleanUp()
            DialogHelper.ErrHandler(sErr, cap, False)
            ' Whatever status the steps had produced is replaced by RET_ERR_SPECIFYERR once the
            ' message has been shown.
            tiCreateESRITin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dFuzzy and writes it with WriteTIN2ZT to
    ''' outBinName. The write runs only when CreateTin returns exactly -1. On an exception only the
    ''' message is shown and RET_ERR_SPECIFYERR is returned.
    ''' </summary>
    Public Function tiCreatePolygonZTin(ByVal binFileName As String, ByVal outBinName As String, _
                                    ByVal dFuzzy As Double, ByVal bP As Boolean, _
                                    ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_TINPOLYZTINZFILE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            ' Here the test is equality with -1, not just any negative value, so a build status of
            ' -2 is returned without writing.
            If tiEr = -1 Then tiEr = clsTheTin.WriteTIN2ZT(outBinName, myProgress)
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            GC.Collect()
            tiCreatePolygonZTin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiCreatePolygonZTin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Loads an existing TIN from sInTinFullName with ReadESRITin and writes it with WriteTIN2ZT to
    ''' triFileName. No fuzzy tolerance is taken because nothing is triangulated here; the loaded
    ''' TIN is written as it stands.
    ''' </summary>
    Public Function tiESRITin2PolygonZTin(ByVal sInTinFullName As String, ByVal triFileName As String, _
                                            ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim rv1 As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_TINPOLYZTINZFILE
            End If

            clsTheTin = New SelleNex.clsTin
            rv1 = clsTheTin.ReadESRITin(sInTinFullName, myProgress)
            ' ReadESRITin reports success as a Boolean, so a failed read is mapped to
            ' RET_ERR_SPECIFYERR and the write is skipped.
            If rv1 = True Then
                tiEr = clsTheTin.WriteTIN2ZT(triFileName, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            GC.Collect()
            tiESRITin2PolygonZTin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiESRITin2PolygonZTin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Same build-then-writeTin sequence as tiCreateESRITin with no break features: CreateTin from
    ''' binFileName with dFuzzy, then writeTin to sOutTinName when the build status is negative.
    ''' </summary>
    Public Function tiPolygonZTin2ESRITin(ByVal binFileName As String, ByVal sOutTinName As String, _
                                            ByVal dFuzzy As Double, ByVal bP As Boolean, _
                                            ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_ESRITINTITLE
            End If

            clsTheTin = New SelleNex.clsTin

            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            If tiEr < 0 Then tiEr = clsTheTin.writeTin(sOutTinName, myProgress)
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            ' The Boolean result of CleanUp is not kept here, so the returned status reflects only
            ' the build and write steps.
            clsTheTin.CleanUp()
            GC.Collect()

            tiPolygonZTin2ESRITin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_ZTINESRITIN
            DialogHelper.ErrHandler(sErr, cap, False)
            tiPolygonZTin2ESRITin = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName and passes dDist to wConcaveHull, which writes its result to
    ''' outBinName. The hull step runs only when CreateTin returns exactly -1.
    ''' </summary>
    Public Function tiCreateConcaveHull(ByVal binFileName As String, ByVal outBinName As String, ByVal dFuzzy As Double, _
                                    ByVal dDist As Double, ByVal bP As Boolean, _
                                    ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_CONCAVETITLE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            ' The hull is computed from the triangulation just built in this same clsTin instance,
            ' so the order build then wConcaveHull cannot be swapped.
            If tiEr = -1 Then tiEr = clsTheTin.wConcaveHull(dDist, outBinName, myProgress)
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiCreateConcaveHull = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_CONCAVETITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiCreateConcaveHull = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dFuzzy, then writeClusterPolygons writes
    ''' polygons for distance dDist to outBinName. bHoles is forwarded unchanged to that call.
    ''' </summary>
    Public Function tiCreateClusterPolygons(ByVal binFileName As String, ByVal outBinName As String, ByVal dFuzzy As Double, _
                                    ByVal dDist As Double, ByVal bHoles As Boolean, ByVal bP As Boolean, _
                                    ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_CLUSTERTITLE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            ' Only an exact -1 from CreateTin allows the cluster step; any other build status
            ' becomes the function result.
            If tiEr = -1 Then tiEr = clsTheTin.writeClusterPolygons(dDist, outBinName, bHoles, myProgress)
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiCreateClusterPolygons = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_CLUSTERTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiCreateClusterPolygons = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dFuzzy, then writeThiessen writes to outBinName
    ''' using dBufferDist. The Thiessen step needs the triangulation built first in the same
    ''' instance.
    ''' </summary>
    Public Function tiCreateThiessen(ByVal binFileName As String, ByVal outBinName As String, ByVal dFuzzy As Double, _
                                    ByVal dBufferDist As Double, ByVal bP As Boolean, _
                                    ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_THIETITLE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            ' dBufferDist reaches only writeThiessen; the build step uses dFuzzy alone.
            If tiEr = -1 Then tiEr = clsTheTin.writeThiessen(outBinName, dBufferDist, myProgress)
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiCreateThiessen = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_THIETITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiCreateThiessen = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Builds a TIN with CreateTin2, passing STR_ARC and STR_EDGE, so the input is handled with arc
    ''' and edge settings rather than the point input of CreateTin3. It then aggregates polygons
    ''' into outBinName with tolerance dAggTol. Errors are handled by the inner Try.
    ''' </summary>
    Public Function tiAggregatePolygons(ByVal binFileName As String, ByVal outBinName As String, _
                               ByVal dFuzzy As Double, ByVal dAggTol As Double, _
                                        ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun = Nothing
        Dim tiEr As Integer
        Try
            Dim rv As Boolean
            Dim clsTheTin As SelleNex.clsTin
            Try
                myProgress = Nothing
                If bP = True Then
                    tiGetFormXY(hW, formX, formY)
                    myProgress = New frmRun
                    myProgress.Left = formX
                    myProgress.Top = formY
                    myProgress.titleText = STR_AGGREGATEPOLY
                End If
                clsTheTin = New SelleNex.clsTin
                ' dFuzzy is the triangulation tolerance, while dAggTol is used only by the
                ' aggregation step that follows.
                tiEr = clsTheTin.CreateTin2(binFileName, dFuzzy, STR_ARC, STR_EDGE, myProgress)
                ' As in tiCreateESRITin, any negative build status allows the aggregation step.
                If tiEr < 0 Then tiEr = clsTheTin.wAggregatePolygons(outBinName, dAggTol, myProgress)
                If bP = True Then
                    myProgress.Close()
                    myProgress.Dispose()
                End If
                rv = clsTheTin.CleanUp()
                System.GC.Collect()
                tiAggregatePolygons = tiEr
            Catch ex As Exception
                Dim sErr As String = ex.Message
                Dim cap As String = STR_AGGREGATEPOLY
                DialogHelper.ErrHandler(sErr, cap, False)
                tiAggregatePolygons = RET_ERR_SPECIFYERR
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds a TIN from binFileName with CreateTin2, arc and edge settings, then writes to
    ''' outBinName with dMin and dMax. sType picks wCenterLinesIn for STR_HOLES or
    ''' createVoronoiPolygonZTins for STR_HOLEZTS.
    ''' </summary>
    Public Function tiCreateCenterlines(ByVal binFileName As String, ByVal outBinName As String, _
                                ByVal dFuzzy As Double, ByVal dMin As Double, ByVal dMax As Double, _
                                    ByVal sType As String, ByVal bP As Boolean, _
                                    ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun = Nothing
        Dim tiEr As Integer
        Try
            Dim rv As Boolean
            Dim clsTheTin As SelleNex.clsTin
            Try
                myProgress = Nothing
                If bP = True Then
                    tiGetFormXY(hW, formX, formY)
                    myProgress = New frmRun
                    myProgress.Left = formX
                    myProgress.Top = formY
                    myProgress.titleText = STR_CENTERLINES
                End If
                clsTheTin = New SelleNex.clsTin
                ' If sType matches neither constant, no TIN is built and no output is written.
                ' tiEr keeps its default of 0, which is returned after CleanUp.
                If sType = STR_HOLES Then
                    tiEr = clsTheTin.CreateTin2(binFileName, dFuzzy, STR_ARC, STR_EDGE, myProgress)
                    ' Both branches build the TIN the same way; only the output step after an
                    ' exact -1 status differs.
                    If tiEr = -1 Then tiEr = clsTheTin.wCenterLinesIn(outBinName, dMin, dMax, myProgress)
                ElseIf sType = STR_HOLEZTS Then
                    tiEr = clsTheTin.CreateTin2(binFileName, dFuzzy, STR_ARC, STR_EDGE, myProgress)
                    If tiEr = -1 Then tiEr = clsTheTin.createVoronoiPolygonZTins(outBinName, dMin, dMax, myProgress)
                End If
                If bP = True Then
                    myProgress.Close()
                    myProgress.Dispose()
                End If
                rv = clsTheTin.CleanUp()
                System.GC.Collect()
                tiCreateCenterlines = tiEr
            Catch ex As Exception
                Dim sErr As String = ex.Message
                Dim cap As String = STR_CENTERLINES
                DialogHelper.ErrHandler(sErr, cap, False)
                tiCreateCenterlines = RET_ERR_SPECIFYERR
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds polygons from binFileName through a clsTopology chain and writes them to outBinName:
    ''' createTopology, removeDangles, constructPolygons, createPolygons. Each step runs only if the
    ''' previous one succeeded, and the first failing status is returned. No clsTin is created, so
    ''' there is no CleanUp call or forced collection.
    ''' </summary>
    Public Function tiBuildPolygonsP(ByVal binFileName As String, ByVal outBinName As String, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        ' tiEr starts at 0, so an exception before createTopology returns still ends in the Catch
        ' with RET_ERR_SPECIFYERR, never with a stale value.
        Dim tiEr As Integer = 0
        myProgress = Nothing
        Try
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_BUILDPOLYSFROMPTS
            End If

            Dim theTopology As clsTopology
            theTopology = New clsTopology
            tiEr = theTopology.createTopology(binFileName, myProgress)
            ' The first step counts as success on any negative status, but the later steps
            ' continue only on exactly -1. A createTopology result of -3, for example, goes on to
            ' removeDangles.
            If tiEr < 0 Then
                tiEr = theTopology.removeDangles(myProgress)
                If tiEr = -1 Then
                    ' Dangles are removed before constructPolygons, so the polygon construction
                    ' works on the cleaned topology held in theTopology.
                    tiEr = theTopology.constructPolygons(myProgress)
                    If tiEr = -1 Then tiEr = theTopology.createPolygons(outBinName, myProgress)
                End If
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            tiBuildPolygonsP = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_BUILDPOLYSFROMPTS
            DialogHelper.ErrHandler(sErr, cap, False)
            tiBuildPolygonsP = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dTol, using the five-argument CreateTin call
    ''' with STR_POINT and STR_EDGE, then writePolygons writes to outBinName. Any negative build
    ''' status allows the write step.
    ''' </summary>
    Public Function tiBuildPolygonsN(ByVal binFileName As String, ByVal outBinName As String, ByVal dTol As Double, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun = Nothing
        Dim tiEr As Integer
        Try
            Dim rv As Boolean
            Dim clsTheTin As SelleNex.clsTin
            Try
                myProgress = Nothing
                If bP = True Then
                    tiGetFormXY(hW, formX, formY)
                    myProgress = New frmRun
                    myProgress.Left = formX
                    myProgress.Top = formY
                    myProgress.titleText = STR_BUILDPOLYSFROMPTS
                End If
                clsTheTin = New SelleNex.clsTin
                ' This overload of CreateTin takes the point and edge settings directly, where
                ' tiCreateESRITin uses CreateTin3 for that case.
                tiEr = clsTheTin.CreateTin(binFileName, dTol, STR_POINT, STR_EDGE, myProgress)
                If tiEr < 0 Then tiEr = clsTheTin.writePolygons(outBinName, myProgress)
                If bP = True Then
                    myProgress.Close()
                    myProgress.Dispose()
                End If
                rv = clsTheTin.CleanUp()
                System.GC.Collect()
                tiBuildPolygonsN = tiEr
            Catch ex As Exception
                Dim sErr As String = ex.Message
                Dim cap As String = STR_BUILDPOLYSFROMPTS
                DialogHelper.ErrHandler(sErr, cap, False)
                tiBuildPolygonsN = RET_ERR_SPECIFYERR
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dTol using CreateTin2 with arc and edge
    ''' settings, then cleanPolygonGaps writes to outBinName. The gap step runs only on an exact -1
    ''' build status.
    ''' </summary>
    Public Function tiCleanPolygonGaps(ByVal binFileName As String, ByVal outBinName As String, ByVal dTol As Double, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun = Nothing
        Dim tiEr As Integer
        Try
            Dim rv As Boolean
            Dim clsTheTin As SelleNex.clsTin
            Try
                myProgress = Nothing
                If bP = True Then
                    tiGetFormXY(hW, formX, formY)
                    myProgress = New frmRun
                    myProgress.Left = formX
                    myProgress.Top = formY
                    myProgress.titleText = STR_CLEAN_POLYGON_GAPS
                End If
                clsTheTin = New SelleNex.clsTin
                ' The tolerance here controls the triangulation; cleanPolygonGaps itself takes no
                ' tolerance.
                tiEr = clsTheTin.CreateTin2(binFileName, dTol, STR_ARC, STR_EDGE, myProgress)
                If tiEr = -1 Then tiEr = clsTheTin.cleanPolygonGaps(outBinName, myProgress)
                If bP = True Then
                    myProgress.Close()
                    myProgress.Dispose()
                End If
                rv = clsTheTin.CleanUp()
                System.GC.Collect()
                tiCleanPolygonGaps = tiEr
            Catch ex As Exception
                Dim sErr As String = ex.Message
                Dim cap As String = STR_CLEAN_POLYGON_GAPS
                DialogHelper.ErrHandler(sErr, cap, False)
                tiCleanPolygonGaps = RET_ERR_SPECIFYERR
            End Try
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Loads a TIN from sInTinFullName, then modifies it with features from binFileName using
    ''' tolerance dFuzzy. It updates it with UpdateAVs and writes it to sOutFName. breakType picks
    ''' the modify call: empty uses ModifyTin, STR_EDGE uses ModifyTin2 and STR_NODE uses
    ''' ModifyTin3. Each failed step shows its own message.
    ''' </summary>
    Public Function tiModifyESRITin(ByVal sInTinFullName As String, ByVal binFileName As String, _
                                    ByVal sOutFName As String, ByVal dFuzzy As Double, ByVal breakType As String, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim rv1 As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_MODIFYTIN
            End If

            clsTheTin = New SelleNex.clsTin
            rv1 = clsTheTin.ReadESRITin(sInTinFullName, myProgress)
            If rv1 = True Then
                ' A breakType matching none of the three cases calls no modify method, so tiEr
                ' stays 0 and the following checks treat the run as failed.
                If breakType = String.Empty Then
                    tiEr = clsTheTin.ModifyTin(binFileName, dFuzzy, myProgress)
                ElseIf breakType = STR_EDGE Then
                    tiEr = clsTheTin.ModifyTin2(binFileName, dFuzzy, STR_POINT, breakType, myProgress)
                ElseIf breakType = STR_NODE Then
                    tiEr = clsTheTin.ModifyTin3(binFileName, dFuzzy, STR_POINT, breakType, myProgress)
                End If
            Else
                ' A failed read shows a message but does not return. tiEr is still 0, so the next
                ' two checks each show their own message as well, and 0 is returned.
                Dim ERR_STR As String = STR_TIN
                Dim formcap As String = STR_MODIFYTIN
                Dim rvb As Boolean = DialogHelper.ErrHandler(ERR_STR, formcap, False)
            End If
            ' A negative status from the modify step is needed before the TIN's values are
            ' updated. Otherwise the creation failure message is shown and the status is kept.
            If tiEr < 0 Then
                tiEr = clsTheTin.UpdateAVs()
            Else
                Dim ERR_STR As String = STR_CREATETIN
                Dim formcap As String = STR_MODIFYTIN
                Dim rvb As Boolean = DialogHelper.ErrHandler(ERR_STR, formcap, False)
            End If
            ' The write needs a negative status from UpdateAVs. After a failure the update message
            ' is shown, and the earlier status is returned unchanged.
            If tiEr < 0 Then
                tiEr = clsTheTin.writeTin(sOutFName, myProgress)
            Else
                Dim ERR_STR As String = STR_UPDATETINAVS
                Dim formcap As String = STR_MODIFYTIN
                Dim rvb As Boolean = DialogHelper.ErrHandler(ERR_STR, formcap, False)
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiModifyESRITin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_MODIFYTIN
            DialogHelper.ErrHandler(sErr, cap, False)
            tiModifyESRITin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Builds a TIN from binFileNameTin with tolerance dFuzzy, then modifies it with features from
    ''' binFileNameFC using dFuzzy1. It then runs UpdateAVs and writes with WriteTIN2ZT to
    ''' triFileName. The two tolerances are separate, so the base build and the modification can use
    ''' different values.
    ''' </summary>
    Public Function tiModifyPolygonZTin(ByVal binFileNameTin As String, ByVal binFileNameFC As String, ByVal triFileName As String, ByVal dFuzzy As Double, ByVal dFuzzy1 As Double, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_MODIFYZTIN
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileNameTin, dFuzzy, myProgress)
            ' The modification runs on the TIN just built, and only if the build status is
            ' negative.
            If tiEr < 0 Then tiEr = clsTheTin.ModifyTin(binFileNameFC, dFuzzy1, myProgress)
            ' A failed build or modify skips UpdateAVs and shows the creation message. Because
            ' tiEr stays non-negative, the next check also shows the update message.
            If tiEr < 0 Then
                tiEr = clsTheTin.UpdateAVs()
            Else
                Dim ERR_STR As String = STR_CREATETIN
                Dim formcap As String = STR_MODIFYZTIN
                Dim rvb As Boolean = DialogHelper.ErrHandler(ERR_STR, formcap, False)
            End If
            ' Only a negative status from UpdateAVs lets the TIN be written; otherwise the earlier
            ' status is returned.
            If tiEr < 0 Then
                tiEr = clsTheTin.WriteTIN2ZT(triFileName, myProgress)
            Else
                Dim ERR_STR As String = STR_UPDATETINAVS
                Dim formcap As String = STR_MODIFYZTIN
                Dim rvb As Boolean = DialogHelper.ErrHandler(ERR_STR, formcap, False)
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiModifyPolygonZTin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_MODIFYZTIN
            DialogHelper.ErrHandler(sErr, cap, False)
            tiModifyPolygonZTin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Loads a TIN from sInTinFullName and writes its nodes to outFileName through wNodes, with
    ''' both of wNodes' Boolean options set to False. A failed read returns RET_ERR_SPECIFYERR
    ''' without writing.
    ''' </summary>
    Public Function tiNodesFromESRITin(ByVal sInTinFullName As String, ByVal outFileName As String, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim rv1 As Boolean
        Dim bPolys As Boolean
        Dim bPeaksSinks As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_XYZTOFC
            End If
            clsTheTin = New SelleNex.clsTin
            rv1 = clsTheTin.ReadESRITin(sInTinFullName, myProgress)
            ' Both flags are fixed here, so this entry point always asks wNodes for its plain node
            ' output.
            bPolys = False : bPeaksSinks = False
            If rv1 = True Then
                tiEr = clsTheTin.wNodes(outFileName, bPolys, bPeaksSinks, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiNodesFromESRITin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiNodesFromESRITin = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dFuzzy, then writes its nodes to outFileName
    ''' through wNodes with both Boolean options False. Any non-negative build status is replaced by
    ''' RET_ERR_SPECIFYERR.
    ''' </summary>
    Public Function tiNodesFromPolygonZTin(ByVal binFileName As String, ByVal outFileName As String, _
                                    ByVal dFuzzy As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim bPolys As Boolean
        Dim bPeaksSinks As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_TINNODESFEATSTITLE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            bPolys = False : bPeaksSinks = False
            ' Unlike most builders here, a failed build does not return its own status; it is
            ' mapped to RET_ERR_SPECIFYERR.
            If tiEr < 0 Then
                tiEr = clsTheTin.wNodes(outFileName, bPolys, bPeaksSinks, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiNodesFromPolygonZTin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiNodesFromPolygonZTin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Loads a TIN from sInTinFullName and writes peaks and sinks to outFileName through wNodes,
    ''' passing True as its first flag and the caller's bNoFlat as the second. A failed read returns
    ''' RET_ERR_SPECIFYERR.
    ''' </summary>
    Public Function tiPeaksAndSinksFromESRITin(ByVal sInTinFullName As String, ByVal outFileName As String, ByVal bNoFlat As Boolean, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim rv1 As Boolean
        Dim bPeaksSinks As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_TINPEAKSINKSTITLE
            End If
            clsTheTin = New SelleNex.clsTin
            rv1 = clsTheTin.ReadESRITin(sInTinFullName, myProgress)
            bPeaksSinks = True
            If rv1 = True Then
                ' This uses the same wNodes call as node output, but with the first flag True and
                ' the second taken from bNoFlat instead of False.
                tiEr = clsTheTin.wNodes(outFileName, bPeaksSinks, bNoFlat, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiPeaksAndSinksFromESRITin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiPeaksAndSinksFromESRITin = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dFuzzy and writes peaks and sinks to
    ''' outFileName through wNodes, with the first flag True and bNoFlat forwarded. A failed build
    ''' returns RET_ERR_SPECIFYERR.
    ''' </summary>
    Public Function tiPeaksAndSinksFromPolygonZTin(ByVal binFileName As String, ByVal outFileName As String, _
                                    ByVal dFuzzy As Double, ByVal bNoFlat As Boolean, _
                                    ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim bPeaksSinks As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_TINPEAKSINKSTITLE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            bPeaksSinks = True
            ' Only a negative build status reaches wNodes; anything else is reported as
            ' RET_ERR_SPECIFYERR.
            If tiEr < 0 Then
                tiEr = clsTheTin.wNodes(outFileName, bPeaksSinks, bNoFlat, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiPeaksAndSinksFromPolygonZTin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiPeaksAndSinksFromPolygonZTin = RET_ERR_SPECIFYERR
        End Try
    End Function

    ''' <summary>
    ''' Loads a TIN from sInTinFullName and writes its edges to outFileName through wEdges, passing
    ''' the caller's sOption unchanged. A failed read returns RET_ERR_SPECIFYERR.
    ''' </summary>
    Public Function tiEdgesFromESRITin(ByVal sInTinFullName As String, ByVal outFileName As String, _
             ByVal sOption As String, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim rv1 As Boolean
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_TINEDGETITLE
            End If

            clsTheTin = New SelleNex.clsTin
            rv1 = clsTheTin.ReadESRITin(sInTinFullName, myProgress)
            If rv1 = True Then
                tiEr = clsTheTin.wEdges(outFileName, sOption, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiEdgesFromESRITin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYZTINTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiEdgesFromESRITin = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Builds a TIN from binFileName with tolerance dFuzzy and writes its edges to outFileName
    ''' through wEdges. The option is fixed to STR_ARCSOUTFLAG, so callers cannot choose it as they
    ''' can in tiEdgesFromESRITin.
    ''' </summary>
    Public Function tiEdgesFromPolygonZTin(ByVal binFileName As String, ByVal outFileName As String, _
                                     ByVal dFuzzy As Double, ByVal bP As Boolean, ByVal hW As Integer) As Integer
        Dim formX As Integer
        Dim formY As Integer
        Dim myProgress As frmRun
        Dim tiEr As Integer
        Dim rv As Boolean
        Dim sOption As String
        Dim clsTheTin As SelleNex.clsTin
        Try
            myProgress = Nothing
            If bP = True Then
                tiGetFormXY(hW, formX, formY)
                myProgress = New frmRun
                myProgress.Left = formX
                myProgress.Top = formY
                myProgress.titleText = STR_POLYTINARCSTITLE
            End If
            clsTheTin = New SelleNex.clsTin
            tiEr = clsTheTin.CreateTin(binFileName, dFuzzy, myProgress)
            ' A negative build status allows the edge output; any other status is reported as
            ' RET_ERR_SPECIFYERR.
            If tiEr < 0 Then
                sOption = STR_ARCSOUTFLAG
                tiEr = clsTheTin.wEdges(outFileName, sOption, myProgress)
            Else
                tiEr = RET_ERR_SPECIFYERR
            End If
            If bP = True Then
                myProgress.Close()
                myProgress.Dispose()
            End If
            rv = clsTheTin.CleanUp()
            System.GC.Collect()
            tiEdgesFromPolygonZTin = tiEr
        Catch ex As Exception
            Dim sErr As String = ex.Message
            Dim cap As String = STR_POLYTINARCSTITLE
            DialogHelper.ErrHandler(sErr, cap, False)
            tiEdgesFromPolygonZTin = RET_ERR_SPECIFYERR
        End Try
    End Function
    ''' <summary>
    ''' Copies iMaxLen to iNewMaxLen and sets iNewLength to one tenth of the largest power of ten
    ''' not above iMaxLen, with 1 as the floor. For 12345 the floor of log10 is 4, giving 1000; for
    ''' 50 it is 1, which is not above 1, giving 1. For 0 or a negative value Log10 gives negative
    ''' infinity or NaN, the comparison is false, and iNewLength is 1.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub ComputeDecimalScale(ByRef iMaxLen As Integer, ByRef iNewMaxLen As Integer, ByRef iNewLength As Integer)
        Dim dTen As Double
        iNewMaxLen = iMaxLen
        dTen = Math.Floor(Math.Log10(iMaxLen))
        ' Only exponents of 2 or more give a power above 1, so values under 100 all get 1.
        If dTen > 1 Then
            iNewLength = CInt(10 ^ (dTen - 1))
        Else
            iNewLength = 1
        End If
    End Sub

End Module

End Namespace
