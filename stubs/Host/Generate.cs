// Stand-in for the host's spatial reference factory (ESRI.ArcGIS.Geometry): the member the generate
// wizard's coordinate-system picker calls, reading a .prj file as the shapefiles' .prj is read.
namespace ESRI.ArcGIS.Geometry
{
    public partial interface ISpatialReferenceFactory
    {
        ISpatialReference CreateESRISpatialReferenceFromPRJFile(string prjFile);
    }

    public partial class SpatialReferenceEnvironmentClass
    {
        public ISpatialReference CreateESRISpatialReferenceFromPRJFile(string prjFile) => FromPrj(System.IO.File.ReadAllText(prjFile));
    }
}
