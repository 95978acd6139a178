' Holds small record classes (ETPoint, etVertex, ETLine, ETNCustomer, ETNFacility, ETPointPos,
' ETPointZID, ETPlAtNode) that only keep their constructor arguments behind read/write properties,
' with no validation or derived values. Crc32Hash plugs a table-driven 32-bit CRC into the
' HashAlgorithm pipeline. Initialize builds a 256-entry table from the polynomial and resets the
' register. HashCore folds each input byte into that register, and HashFinal returns its
' complement. The ETSharedFunctions module maps a command number to its caption text.
Namespace SelleNex
	Public Class ETPoint
		'this class registers points
		Protected _X As Double, _Y As Double

		''' <summary>
		''' The parameterless constructor leaves both coordinates at 0.
		''' </summary>
		Public Sub New()

		End Sub
		Public Sub New(ByVal x As Double, ByVal y As Double)
			_X = x
			_Y = y
		End Sub
		Public Property X() As Double
			Get
				Return _X
			End Get
			Set(ByVal Value As Double)
				_X = Value
			End Set
		End Property
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal Value As Double)
				_Y = Value
			End Set
		End Property
	End Class

	Public Class etVertex
		'this class registers vertices
		Protected _X As Double, _Y As Double, _Z As Double, _Pos As Double, _XY As String

		Public Sub New()

		End Sub
		''' <summary>
		''' XY is stored exactly as passed and is never computed from X and Y, so the two can
		''' disagree if either side is changed later.
		''' </summary>
		Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Z As Double, ByVal Pos As Double, ByVal XY As String)
			_X = x
			_Y = y
			_Z = Z
			_Pos = Pos
			_XY = XY
		End Sub
		Public Property X() As Double
			Get
				Return _X
			End Get
			Set(ByVal Value As Double)
				_X = Value
			End Set
		End Property
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal Value As Double)
				_Y = Value
			End Set
		End Property
		Public Property Z() As Double
			Get
				Return _Z
			End Get
			Set(ByVal Value As Double)
				_Z = Value
			End Set
		End Property
		Public Property Pos() As Double
			Get
				Return _Pos
			End Get
			Set(ByVal Value As Double)
				_Pos = Value
			End Set
		End Property
		Public Property XY() As String
			Get
				Return _XY
			End Get
			Set(ByVal Value As String)
				_XY = Value
			End Set
		End Property
	End Class

	Public Class ETLine
		'this class defines a line object
		Protected _P1 As ETPoint
		Protected _P2 As ETPoint
		'constructors
		Public Sub New()

		End Sub
		''' <summary>
		''' The two points are kept as references, not copies, so later edits to either ETPoint show
		''' through this line; after the parameterless constructor both stay Nothing.
		''' </summary>
		Public Sub New(ByVal p1 As ETPoint, ByVal p2 As ETPoint)
			_P1 = p1
			_P2 = p2
		End Sub
		Public Property P1() As ETPoint
			Get
				Return _P1
			End Get
			Set(ByVal Value As ETPoint)
				_P1 = Value
			End Set
		End Property
		Public Property P2() As ETPoint
			Get
				Return _P2
			End Get
			Set(ByVal Value As ETPoint)
				_P2 = Value
			End Set
		End Property
	End Class

	Public Class ETNCustomer
		Protected _X As Double, _Y As Double, _Z As Double, _X1 As Double, _Y1 As Double
		''' <summary>
		''' Both names are Integer, because in VB one As clause types every name in its list.
		''' </summary>
		Protected _OID, _Center As Integer
		Protected _Cost As Double, _WCost As Double, _CutOff As Double

		''' <summary>
		''' There is no parameterless constructor, so every field must be supplied when an
		''' ETNCustomer is created.
		''' </summary>
		Public Sub New(ByVal xVal As Double, ByVal yVal As Double, ByVal zVal As Double, _
		ByVal x1Val As Double, ByVal y1Val As Double, ByVal OIDVal As Integer, ByVal CenterVal As Integer, _
		ByVal CostVal As Double, ByVal WCostVal As Double, ByVal CutOffVal As Double)

			_X = xVal
			_Y = yVal
			_Z = zVal
			_X1 = x1Val
			_Y1 = y1Val
			_OID = OIDVal
			_Center = CenterVal
			_Cost = CostVal
			_WCost = WCostVal
			_CutOff = CutOffVal
		End Sub

		Public Property X() As Double
			Get
				Return _X
			End Get
			Set(ByVal Value As Double)
				_X = Value
			End Set
		End Property
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal Value As Double)
				_Y = Value
			End Set
		End Property
		Public Property Z() As Double
			Get
				Return _Z
			End Get
			Set(ByVal Value As Double)
				_Z = Value
			End Set
		End Property
		Public Property X1() As Double
			Get
				Return _X1
			End Get
			Set(ByVal Value As Double)
				_X1 = Value
			End Set
		End Property
		Public Property Y1() As Double
			Get
				Return _Y1
			End Get
			Set(ByVal Value As Double)
				_Y1 = Value
			End Set
		End Property
		Public Property OID() As Integer
			Get
				Return _OID
			End Get
			Set(ByVal Value As Integer)
				_OID = Value
			End Set
		End Property
		Public Property Center() As Integer
			Get
				Return _Center
			End Get
			Set(ByVal Value As Integer)
				_Center = Value
			End Set
		End Property
		Public Property Cost() As Double
			Get
				Return _Cost
			End Get
			Set(ByVal Value As Double)
				_Cost = Value
			End Set
		End Property
		Public Property WCost() As Double
			Get
				Return _WCost
			End Get
			Set(ByVal Value As Double)
				_WCost = Value
			End Set
		End Property
		Public Property CutOff() As Double
			Get
				Return _CutOff
			End Get
			Set(ByVal Value As Double)
				_CutOff = Value
			End Set
		End Property
	End Class

	Public Class ETNFacility
		Protected _X As Double, _Y As Double, _Z As Double
		Protected _OID As Integer
		''' <summary>
		''' One As clause types all three as Byte, so each holds 0 to 255.
		''' </summary>
		Protected _Candidate, _Center, _Fixed As Byte

		Public Sub New(ByVal xVal As Double, ByVal yVal As Double, ByVal zVal As Double, _
						ByVal OIDVal As Integer, ByVal CandVal As Byte, ByVal CenterVal As Byte, ByVal FixedVal As Byte)

			_X = xVal
			_Y = yVal
			_Z = zVal
			_OID = OIDVal
			_Candidate = CandVal
			_Center = CenterVal
			_Fixed = FixedVal
		End Sub
		Public Property X() As Double
			Get
				Return _X
			End Get
			Set(ByVal Value As Double)
				_X = Value
			End Set
		End Property
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal Value As Double)
				_Y = Value
			End Set
		End Property
		Public Property Z() As Double
			Get
				Return _Z
			End Get
			Set(ByVal Value As Double)
				_Z = Value
			End Set
		End Property
		Public Property OID() As Integer
			Get
				Return _OID
			End Get
			Set(ByVal Value As Integer)
				_OID = Value
			End Set
		End Property
		Public Property Candidate() As Byte
			Get
				Return _Candidate
			End Get
			Set(ByVal Value As Byte)
				_Candidate = Value
			End Set
		End Property
		Public Property Center() As Byte
			Get
				Return _Center
			End Get
			Set(ByVal Value As Byte)
				_Center = Value
			End Set
		End Property
		Public Property Fixed() As Byte
			Get
				Return _Fixed
			End Get
			Set(ByVal Value As Byte)
				_Fixed = Value
			End Set
		End Property

	End Class

	Public Class ETPointPos
		Protected _X As Double, _Y As Double, _Pos1 As Double, _Pos2 As Double
		Public Sub New()

		End Sub
		Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Pos1 As Double, ByVal Pos2 As Double)
			_X = x
			_Y = y
			_Pos1 = Pos1
			_Pos2 = Pos2
		End Sub
		Public Property X() As Double
			Get
				Return _X
			End Get
			Set(ByVal Value As Double)
				_X = Value
			End Set
		End Property
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal Value As Double)
				_Y = Value
			End Set
		End Property
		Public Property Pos1() As Double
			Get
				Return _Pos1
			End Get
			Set(ByVal Value As Double)
				_Pos1 = Value
			End Set
		End Property
		Public Property Pos2() As Double
			Get
				Return _Pos2
			End Get
			Set(ByVal Value As Double)
				_Pos2 = Value
			End Set
		End Property
	End Class

	Public Class ETPointZID
		Protected _X As Double, _Y As Double, _Z As Double
		Protected _ID As Integer
		Public Sub New()

		End Sub
		''' <summary>
		''' ID is an Integer kept apart from the Double coordinates; nothing here ties it to any
		''' other object.
		''' </summary>
		Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal id As Integer)
			_X = x
			_Y = y
			_Z = z
			_ID = id
		End Sub
		Public Property X() As Double
			Get
				Return _X
			End Get
			Set(ByVal Value As Double)
				_X = Value
			End Set
		End Property
		Public Property Y() As Double
			Get
				Return _Y
			End Get
			Set(ByVal Value As Double)
				_Y = Value
			End Set
		End Property
		Public Property Z() As Double
			Get
				Return _Z
			End Get
			Set(ByVal Value As Double)
				_Z = Value
			End Set
		End Property
		Public Property ID() As Integer
			Get
				Return _ID
			End Get
			Set(ByVal Value As Integer)
				_ID = Value
			End Set
		End Property
	End Class

	''' <summary>
	''' Works on bits least significant first: both the table entries and the register update shift
	''' right, so each input byte is folded in through the register's low byte.
	''' </summary>
	Public Class Crc32Hash
		Inherits System.Security.Cryptography.HashAlgorithm

		''' <summary>
		''' Held as a signed Integer so its top bit fits; genTable XORs it into an entry after each
		''' shift that drops a 1 bit.
		''' </summary>
		Private Const DefaultPolynomial As Integer = -306674912

		Private myTable() As Integer
		''' <summary>
		''' Starts with all bits set (-1), and Initialize resets it to that same value before each
		''' new hash.
		''' </summary>
		Private myRegister As Integer = -1
		Private myPolynomial As Integer

		Public Sub New()
			' HashSizeValue tells the HashAlgorithm base the result is 32 bits, matching the four
			' bytes HashFinal returns.
			HashSizeValue = 32
			myPolynomial = Crc32Hash.DefaultPolynomial
			Initialize()
		End Sub
		Public Sub New(ByVal Polynomial As Integer)
			HashSizeValue = 32
			myPolynomial = Polynomial
			Initialize()
		End Sub

		Protected Overrides Sub HashCore(ByVal array() As Byte, ByVal ibStart As Integer, ByVal cbSize As Integer)
			' Covers only the slice ibStart to ibStart + cbSize - 1; a cbSize of 0 runs no
			' iterations and leaves the register unchanged.
			For i As Integer = ibStart To ibStart + cbSize - 1
				' Combines the register's low byte with the input byte, so tmp is always 0 to 255
				' and indexes the 256-entry table.
				Dim tmp As Integer = (myRegister And 255) Xor array(i)
				' Shifts the register right 8 bits without sign extension. And &HFFFFFF00 (which
				' is -256) clears the low byte so that \ 256 divides exactly, and And &HFFFFFF
				' clears the top byte that a negative value fills with ones. Example: -1 becomes
				' -256, then -1, then &HFFFFFF.
				myRegister = ((myRegister And &HFFFFFF00) \ 256) And &HFFFFFF
				myRegister = myRegister Xor myTable(tmp)
			Next i
		End Sub

		Protected Overrides Function HashFinal() As Byte()
			' Returns the complement of the register, with BitConverter ordering the four bytes by
			' the machine's endianness. The register is not reset here; ComputeHash in the base
			' class calls Initialize after taking the result.
			Dim CRCCode() As Byte = BitConverter.GetBytes(Not myRegister)
			Return CRCCode
		End Function

		Public Overrides Sub Initialize()
			myRegister = -1
			' Rebuilds the table on every reset, always from the polynomial chosen in the
			' constructor.
			myTable = genTable(myPolynomial)
		End Sub

		Private Shared Function genTable(ByVal Polynomial As Integer) As Integer()
			Dim mTable(255) As Integer
			Dim MCRC As Integer
			For I As Integer = 0 To 255
				MCRC = I
				For J As Integer = 0 To 7
					If (MCRC And 1) = 1 Then
						' (MCRC And -2) clears bit 0 so the Long division by 2 is exact. And
						' 2147483647L then clears the sign bit, which turns it into a logical
						' right shift whose result always fits Convert.ToInt32, even for negative
						' MCRC.
						MCRC = Convert.ToInt32((MCRC And -2) \ 2L And 2147483647L)
						MCRC = MCRC Xor Polynomial
					Else
						MCRC = Convert.ToInt32((MCRC And -2) \ 2L And 2147483647L)
					End If
				Next
				' Each entry depends only on its index and the polynomial, so two hashers with the
				' same polynomial get identical tables.
				mTable(I) = MCRC
			Next
			Return mTable
		End Function

	End Class

	Public Class ETPlAtNode
		Protected _plID As String, _nodeType As Short, _ang As Double
		Public Sub New()

		End Sub
		''' <summary>
		''' Values are stored as given; nodeType and ang carry no range checks.
		''' </summary>
		Public Sub New(ByVal plID As String, ByVal nodeType As Short, ByVal ang As Double)
			_plID = plID
			_nodeType = nodeType
			_ang = ang
		End Sub

		Public Property plID() As String
			Get
				Return _plID
			End Get
			Set(ByVal Value As String)
				_plID = Value
			End Set
		End Property
		Public Property nodeType() As Short
			Get
				Return _nodeType
			End Get
			Set(ByVal Value As Short)
				_nodeType = Value
			End Set
		End Property
		Public Property ang() As Double
			Get
				Return _ang
			End Get
			Set(ByVal Value As Double)
				_ang = Value
			End Set
		End Property
	End Class

	''' <summary>
	''' Texts shared by the toolbar commands.
	''' </summary>
	Public Module ETSharedFunctions
		''' <summary>
		''' A command's caption and tooltip, by the command's number (9: the log viewer).
		''' </summary>
		Public Function CYVOVOCommandsTooltips(ByVal index As Integer) As String
			' Only 9 has text; any other number, including 0 or a negative one, falls through to
			' String.Empty.
			Select Case index
				Case 9
					Return "View the log"
			End Select
			Return String.Empty
		End Function
	End Module
End Namespace
