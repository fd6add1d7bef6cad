/*
 * Declares the namespace's shared event signatures and enumerations; the aliases shorten Windows
 * Forms, Drawing and ComponentModel names, and only the Drawing alias is used in these
 * declarations. Public members form the outward surface, while internal ones stay inside the
 * assembly.
 */
using wf_LP = System.Windows.Forms;
using dd_LP = System.Drawing;
using sdm_List_LP = System.ComponentModel;

//*********************
// BackGround Classes *
//*********************
namespace sellaTia.LongProfile
{
    #region Delegates
    public delegate void EventType_Info(string info_text);
    /// <summary>
    /// The optional object_table defaults to an empty string, so handlers receive "" whenever a
    /// caller passes only the id.
    /// </summary>
    public delegate void EventType_Edit(string object_id, string object_table = "");
    /// <summary>
    /// property_value is typed object, so any value, boxed if it is a value type, travels through
    /// one signature.
    /// </summary>
    public delegate void EventType_ObjectPropertyValueChanged(string object_name, string property_name, object property_value, string object_table = "");
    public delegate void EventType_ContextMenu(dd_LP.Point location, string object_id, string object_table = "");

    internal delegate void EventType_Edit_Object(object value);
    /// <summary>
    /// Must stay internal: it exposes the internal enumFunctionType, and making the delegate public
    /// would fail with inconsistent accessibility.
    /// </summary>
    internal delegate void EventType_FunctionIndexChange(int index, enumFunctionType function_type, float function_value);

    internal delegate void EventType_Empty();

    #endregion // -----------------------------------------------------------------------------
    #region Enumerated
    /// <summary>
    /// NotDefined is value 0, so an unassigned field of this type reads as NotDefined.
    /// </summary>
    public enum enumFormatType { NotDefined, SewerGravity, SewerDelivery, WaterSupply, River };

    // * Node
    internal enum eNodeType { Node, Terrain, ConnectedObject, Crossing, ElevationDirectionalBreakpoint };
    /// <summary>
    /// Values are explicit and grouped by hundreds or twenties, so inserting a member keeps
    /// existing numbers stable; an unassigned field reads as SewerManhole, value 0.
    /// </summary>
    public enum eNodeSubType {
        SewerManhole = 0,
        SewerManholeWithAirReliefValve = 1,
        SewerManholeWithDischargeValve = 2,
        SewerDropManhole = 3,
        SewerChamber = 4,

        RegulatingValve = 20,
        DischargeValve = 21,
        Hydrant = 22,
        HydrantWithAirReliefValve = 23,
        HydrantWithDischargeValve = 24,
        PavementHydrant = 25,
        PavementHydrantWithAirReliefValve = 26,
        PavementHydrantWithDischargeValve = 27,
        RiserOutlet = 28,
        FittingChamber = 29,
        FittingChamberWithAirReliefValve = 30,
        FittingChamberWithDischargeValve = 31,

        CrossSection = 50,

        Terrain = 100,
        HouseConnection = 200,

        UndergroundCrossing = 300,
        ElevatedCrossing = 301,

        ElevationDirectionalBreakpoint = 400
    }
    /// <summary>
    /// Without explicit values ElevationDirectionalBreakpoint is 0 here, unlike its value 400 in
    /// eNodeSubType, so the two enums cannot be cast into each other.
    /// </summary>
    internal enum eConnectedObjectType { ElevationDirectionalBreakpoint, HouseConnection }

    internal enum eLinkType { Duct, LogicalConnection, Reach, HouseConnection }

    internal enum eTableGraphic { None, NodeDirection, NodeExternConnection }

    // *
    internal enum eVerticalScaleStyle { Axis, AxisArrow, Simple, Ruler, Map };
    internal enum eShape { Circle, Egg, Rectangle, CrossSection };
    internal enum eAxisPosition { Grid, Link, Z, Terrain, Table };
    internal enum eReferencePlaneStyle { Text, SpotHeight };
    internal enum eElevationLabel { Line, SpotHeight };
    internal enum eConnectedObjectStyle { None, Rectangle, Circle, Cross, Arrow, ArrowHead };

    // *
    internal enum enumFunctionType { None, LineUp, UniformSlope, AlignUp, AlignDown, MoveUp, RiverShiftElevationToMin }

    #endregion // -----------------------------------------------------------------------------
}
