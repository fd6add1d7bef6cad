/*
 * Defines two integer-coded enums: five kinds of data, and WKB geometry types with -1 meaning not
 * set.
 */
namespace sellaTia.Common
{
    public enum enumDataType
    {
        enumObjectGeometry = 1,
        dHQ = 2,
        HQ = 3,
        TimeSeries = 4,
        Pattern = 5
    }

    public enum enumWKBGeometry
    {
        WKBNotSet = -1,
        WKBPoint = 1,
        WKBLineString = 2,
        WKBPolygon = 3
    }
}
