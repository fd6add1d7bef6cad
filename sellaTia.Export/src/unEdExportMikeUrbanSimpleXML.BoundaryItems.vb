' Builds the XML pieces for the boundary-item group of the export: a metadata group that declares
' the columns and unit rules of the msm_BItem table, and "Rows" sets of boundary and boundary-item
' records for load allocation and for point inflows. Each row set comes in a boundary/item pair.
' The boundary method writes a row whose MUID is a name or feature ID, and the item method writes
' rows whose BoundaryID repeats that same value, so both methods of a pair must be fed the same
' lists in the same order. Every row builder reports progress as it loops, logs exceptions instead
' of throwing, and adds its rows to the caller's root only after the loop has finished.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Imports sellaTia.TypeLib
Imports sellaTia

Partial Module unEdExportMikeUrbanSimpleXML

#Region " Constants declaration"
#End Region

#Region " Structures declaration"
#End Region

#Region " Enums declaration"
#End Region

#Region " Variables declaration"
#End Region

#Region " Methods and functions"

#Region " Group_B creators"

#Region " Boundary sources creators"

    ''' <summary>
    ''' Returns a "Group" element named msm_BItem that holds only the metadata built from the column
    ''' table below. The unit strings in the table are keyed on the values that the
    ''' AppendGroupBBoundaryElement_* and AppendGroupBItemElement_* methods in this module write.
    ''' Changing a fixed code in those methods, such as TypeNo or ConnectionTypeNo, changes which
    ''' unit clause applies to the exported value.
    ''' </summary>
    Private Function CreateGroupBItemElement(ByVal xmlDoc As xml.XmlDocument) As xml.XmlElement
        Dim xmlMetadataItems As xml.XmlElement = xmlDoc.CreateElement("Group")
        xmlMetadataItems.Attributes.Append(CreateAttribute(xmlDoc, "Name", "msm_BItem"))

        ' Each row is {column name, column type, unit}, and an empty unit means the column has
        ' none. A unit string is a list of "Unit WHERE condition" clauses joined by the literal
        ' text "&amp;", which is written here already in escaped form. The conditions test this
        ' row's own columns ($TypeNo, $LoadModelNo, $VariationNo, $LoadMethodNo). They also test
        ' columns of the msm_BBoundary and msm_ADComponent rows reached through BoundaryID and
        ' TrapComponentID. Where a clause is split over lines, the spacing depends on the
        ' fragments. For example, "TypeNo = 12" & " AND ..." relies on the leading space of the
        ' second fragment, so keep a space on one side of every join. Every attribute name that
        ' the AppendGroupBItemElement_* methods write must appear in this table.
        Dim arrMetadataColumn As String(,) = New String(,) {{"OBJECTID", "Long Integer", String.Empty}, _
                                                                    {"MUID", "Text(40)", String.Empty}, _
                                                                    {"Sqn", "Long Integer", String.Empty}, _
                                                                    {"Description", "Text(255)", String.Empty}, _
                                                                    {"BoundaryID", "Text(40)", String.Empty}, _
                                                                    {"BoundaryType", "Short Integer", String.Empty}, _
                                                                    {"TypeNo", "Short Integer", String.Empty}, _
                                                                    {"TrapComponentID", "Text(40)", String.Empty}, _
                                                                    {"TrapFractionID", "Text(40)", String.Empty}, _
                                                                    {"Fraction", "Double", "OnePerOne"}, _
                                                                    {"LoadTypeNo", "Short Integer", String.Empty}, _
                                                                    {"VariationNo", "Short Integer", String.Empty}, _
                                                                    {"LoadModelNo", "Short Integer", String.Empty}, _
                                                                                                                    {"ConstantValue", "Double", _
                                                                     "MicroMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 1 AND $TypeNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecondPerMeter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5 AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [2,3] AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 2 AND $TypeNo = 1 " & _
                                                                     "&amp; MeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5 AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [2,3] AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 1 AND $msm_BBoundary#MUID#BoundaryID.NodeLoadTypeNo = 2 AND $TypeNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo = 3 AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 1 AND $msm_BBoundary#MUID#BoundaryID.NodeLoadTypeNo = 1 AND $TypeNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [1,2,4] AND $TypeNo = 1 " & _
                                                                     "&amp; Hour WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 7 " & _
                                                                     " AND $TypeNo = 4 " & _
                                                                     "&amp; PerCent WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 8 " & _
                                                                     " AND $TypeNo = 5 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 3 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 3 " & _
                                                                     "&amp; KiloGramPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 4 " & _
                                                                     "&amp; LiterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 4 " & _
                                                                     "&amp; MillionPer100MilliLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 5 AND $TypeNo = 2 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 4 AND $TypeNo = 2 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 3 " & _
                                                                     "&amp; MicroMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 4 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12" & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 3 " & _
                                                                     "&amp; KiloGramPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 4 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 AND $TypeNo = 3 AND $LoadModelNo = 3 " & _
                                                                     "&amp; LiterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 AND $TypeNo = 3 AND $LoadModelNo = 4 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12" & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 4 AND $TypeNo = 2 " & _
                                                                     "&amp; MillionPer100MilliLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12" & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 5 AND $TypeNo = 2 " & _
                                                                     "&amp; Hour WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 7 " & _
                                                                     " AND $TypeNo = 4 " & _
                                                                     "&amp; PerCent WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12" & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 8 " & _
                                                                     " AND $TypeNo = 5 " & _
                                                                     "&amp; Meter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12"}, _
                                                                    {"StartUpNo", "Short Integer", String.Empty}, _
                                                                    {"StartUpValue", "Double", _
                                                                     "MicroMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 1 AND $TypeNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecondPerMeter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5 " & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [2,3] AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 2 AND $TypeNo = 1 " & _
                                                                     "&amp; MeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5 " & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [2,3] AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 1 AND $msm_BBoundary#MUID#BoundaryID.NodeLoadTypeNo = 2 AND $TypeNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] " & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo = 3 AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 1 AND $msm_BBoundary#MUID#BoundaryID.NodeLoadTypeNo = 1 AND $TypeNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] " & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [1,2,4] AND $TypeNo = 1 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5,12] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 3 " & _
                                                                     "&amp; Hour WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5,12]" & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 7 " & _
                                                                     " AND $TypeNo = 4 " & _
                                                                     "&amp; PerCent WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5,12]" & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 8 " & _
                                                                     " AND $TypeNo = 5 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 3 " & _
                                                                     "&amp; KiloGramPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 4 " & _
                                                                     "&amp; LiterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 4 " & _
                                                                     "&amp; MillionPer100MilliLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5,12] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 5 AND $TypeNo = 2 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5,12] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 4 AND $TypeNo = 2 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 3 " & _
                                                                     "&amp; MicroMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 4 " & _
                                                                     "&amp; Meter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12"}, _
                                                                    {"StartUpTime", "Double", "Second"}, _
                                                                    {"DPProfileID", "Text(40)", String.Empty}, _
                                                                    {"LoadMethodNo", "Short Integer", String.Empty}, _
                                                                    {"CyclicValue", "Double", _
                                                                     "CubicMeterPerSecondPerMeter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5" & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 2 AND $TypeNo = 1 AND $VariationNo = 2 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; MeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5" & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo = 3 AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 1 AND $msm_BBoundary#MUID#BoundaryID.NodeLoadTypeNo = 2 AND $TypeNo = 1 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 5" & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo = 3 AND $msm_BBoundary#MUID#BoundaryID.IndividualConnectionNo = 1 AND $msm_BBoundary#MUID#BoundaryID.NodeLoadTypeNo = 1 AND $TypeNo = 1 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] " & _
                                                                     " AND $msm_BBoundary#MUID#BoundaryID.ConnectionTypeNo IN [1,2,3,4] AND $TypeNo = 1 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; CubicMeterPerSecondPerHectar WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] " & _
                                                                     " AND $TypeNo = 1 AND $LoadMethodNo = 2 " & _
                                                                     "&amp; CubicMeterPerPersonPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] " & _
                                                                     " AND $TypeNo = 1 AND $LoadMethodNo = 3 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 3 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5]" & _
                                                                     " AND $TypeNo = 3 AND $LoadModelNo = 3 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; KiloGramPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 4 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; LiterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 4 AND $LoadMethodNo = 1 " & _
                                                                     "&amp; KiloGramPerPersonPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 4 AND $LoadMethodNo = 3 " & _
                                                                     "&amp; MillionPer100MilliLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 5 AND $TypeNo = 2 " & _
                                                                     "&amp; LiterPerPersonPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 4 AND $LoadMethodNo = 3 " & _
                                                                     "&amp; KiloGramPerHectarPerDay WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 4 AND $LoadMethodNo = 2 " & _
                                                                     "&amp; CubicMeterPerSecondPerHectar WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] AND $TypeNo = 3 AND $LoadModelNo = 4 AND $LoadMethodNo = 2 " & _
                                                                     "&amp; Hour WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 7 AND $TypeNo = 4 " & _
                                                                     "&amp; PerCent WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [2,5] AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 8 AND $TypeNo = 5 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo IN [1,2,5] " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 4 AND $TypeNo = 2 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 3 " & _
                                                                     "&amp; MicroMeterPerSecond WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 4 " & _
                                                                     "&amp; MilliGramPerLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo IN [1,2,3,6] AND $TypeNo = 2 AND $LoadModelNo = 3 " & _
                                                                     "&amp; DegreeCelsius WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 4 AND $TypeNo = 2 " & _
                                                                     "&amp; MillionPer100MilliLiter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 5 AND $TypeNo = 2 " & _
                                                                     "&amp; Hour WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 7 AND $TypeNo = 4 " & _
                                                                     "&amp; PerCent WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12 " & _
                                                                     " AND $msm_ADComponent#MUID#TrapComponentID.TypeNo = 8 AND $TypeNo = 5 " & _
                                                                     "&amp; Meter WHERE $msm_BBoundary#MUID#BoundaryID.TypeNo = 12"}, _
                                                                    {"BridgeTypeNo", "Short Integer", String.Empty}, _
                                                                    {"TSConnection", "Text(255)", String.Empty}, _
                                                                    {"DataTypeName", "Text(100)", String.Empty}, _
                                                                    {"TimeseriesName", "Text(100)", String.Empty}, _
                                                                    {"WholeFileNo", "Short Integer", String.Empty}, _
                                                                    {"ValidityIntervalNo", "Short Integer", String.Empty}, _
                                                                    {"ValidityBegin", "Date", String.Empty}, _
                                                                    {"ValidityEnd", "Date", String.Empty}}


        ' The whole column table, units included, is handed over in the order listed and turned
        ' into one metadata child of the group element.
        Dim xmlMetadata As xml.XmlElement = CreateMetadataElement(xmlDoc, arrMetadataColumn)
        xmlMetadataItems.AppendChild(xmlMetadata)

        ' The group carries no data rows of its own here; the row-building methods in this module
        ' append their "Rows" to whatever root element their caller passes in.
        Return xmlMetadataItems
    End Function

    ''' <summary>
    ''' Writes one msm_BBoundary row for each load category. Index i pairs ListOfLoadCategoryNo(i)
    ''' with ListOfLoadCategoryName(i), so the name list must be at least as long as the number
    ''' list. A shorter name list throws inside the loop, the exception is logged, and no rows reach
    ''' root.
    ''' </summary>
    Private Sub AppendGroupBBoundaryElement_LoadAllocation(ByVal xmlDoc As xml.XmlDocument, _
                                                           ByRef root As xml.XmlElement, _
                                                           ByRef ListOfLoadCategoryNo As List(Of Integer), _
                                                           ByRef ListOfLoadCategoryName As List(Of String))
        Try
            Dim xmlRows As xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRow As xml.XmlElement = Nothing

            ' iLast is Count - 1, so an empty list gives -1: the loop does not run, and an empty
            ' "Rows" element is still appended to root.
            Dim iLast As Integer = ListOfLoadCategoryNo.Count - 1
            Dim iPercentDone As Integer = 0

            ' Resets the progress display to 0 before the loop, so it does not keep a value left
            ' over from an earlier step.
            unEdService.ProgressValue(iPercentDone)

            For i As Integer = 0 To iLast
                ' VB's "/" divides as Double, and CInt rounds to the nearest value, with halves
                ' going to even. With 8 categories, i = 1 gives 12.5, which becomes 12, and i = 3
                ' gives 37.5, which becomes 38. Progress is sent only when this rounded percentage
                ' changes, which limits the calls to about one per percent. The highest value sent
                ' is 100 * iLast / (iLast + 1), for example 50 for two categories.
                If CInt(100 * i / (iLast + 1)) <> iPercentDone Then
                    iPercentDone = CInt(100 * i / (iLast + 1))
                    unEdService.ProgressValue(iPercentDone)
                End If

                xmlRow = xmlDoc.CreateElement("R")
                ' The category name becomes the boundary's MUID, and
                ' AppendGroupBItemElement_LoadAllocation uses the same name as BoundaryID to link
                ' its item row back here. Names are not checked for uniqueness, so a repeated name
                ' yields two boundaries with the same MUID.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "MUID", ListOfLoadCategoryName(i)))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ApplyBoundaryNo", "1"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "GroupNo", "2"))
                ' All load-allocation boundaries get TypeNo 5 with ConnectionTypeNo 5. In the
                ' metadata unit rules, no ConstantValue or StartUpValue clause lists
                ' ConnectionTypeNo 5, which is consistent with the matching item rows leaving
                ' those values empty.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "5"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ConnectionTypeNo", "5"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "SourceLocationNo", "0"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "IndividualConnectionNo", "1"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "NodeLoadTypeNo", "1"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "CatchLoadNo", "0"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "OpenBoundaryNo", "0"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "DistributeNo", "0"))
                ' Kmix is written as the literal text "0.5", so the decimal point does not depend
                ' on the current culture.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "Kmix", "0.5"))
                ' Unlike the point-inflow boundaries, which always use category 1, each row here
                ' carries its own category number from the list.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "LoadCategoryNo", ListOfLoadCategoryNo(i).ToString))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "GridTypeNo", "1"))

                xmlRows.AppendChild(xmlRow)
            Next

            ' Appending only after the loop means root gets either the complete set of rows or, if
            ' an exception occurs, nothing at all.
            root.AppendChild(xmlRows)
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller carries on with root unchanged
            ' and receives no signal that this section failed.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:AppendGroupBBoundaryElement_LoadAllocation", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one msm_BItem row for each load category, linked by BoundaryID to the boundary row
    ''' that AppendGroupBBoundaryElement_LoadAllocation wrote under the same name. The three lists
    ''' are read by the same index, so the name and profile-ID lists must each be at least as long
    ''' as the category-number list. Otherwise the loop throws, the error is logged, and no rows are
    ''' added.
    ''' </summary>
    Private Sub AppendGroupBItemElement_LoadAllocation(ByVal xmlDoc As xml.XmlDocument, _
                                               ByRef root As xml.XmlElement, _
                                               ByRef ListOfLoadCategoryNo As List(Of Integer), _
                                               ByRef ListOfLoadCategoryName As List(Of String), _
                                               ByRef ListOfPatternProfileID As List(Of String))
        Try
            Dim xmlRows As xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRow As xml.XmlElement = Nothing

            Dim iLast As Integer = ListOfLoadCategoryNo.Count - 1
            Dim iPercentDone As Integer = 0

            unEdService.ProgressValue(iPercentDone)

            For i As Integer = 0 To iLast
                If CInt(100 * i / (iLast + 1)) <> iPercentDone Then
                    iPercentDone = CInt(100 * i / (iLast + 1))
                    unEdService.ProgressValue(iPercentDone)
                End If

                xmlRow = xmlDoc.CreateElement("R")
                ' MUID, BoundaryID and Description all take the category name, so each load
                ' category yields exactly one item, whose MUID equals its boundary's MUID.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "MUID", ListOfLoadCategoryName(i)))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "BoundaryID", ListOfLoadCategoryName(i)))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "Description", ListOfLoadCategoryName(i)))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "BoundaryType", "5"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "1"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "Fraction", "1"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "LoadTypeNo", "2"))
                ' VariationNo 2 with LoadMethodNo 4 ties the item to the profile named in
                ' DPProfileID. Checked against the CyclicValue unit rules, TypeNo 1 with
                ' LoadMethodNo 4 matches no clause, because every TypeNo 1 clause requires
                ' LoadMethodNo 1, 2 or 3. This fits CyclicValue being left empty below.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "VariationNo", "2"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "DPProfileID", ListOfPatternProfileID(i)))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "LoadMethodNo", "4"))
                ' These value attributes are written but left empty, so the columns are present in
                ' the row without carrying a number.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "CyclicValue", String.Empty))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ConstantValue", String.Empty))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "StartUpNo", "0"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "StartUpValue", String.Empty))
                ' StartUpTime is in seconds, according to the metadata table ("Second"), and
                ' StartUpNo 0 is written next to it.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "StartUpTime", "60"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "WholeFileNo", "1"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ValidityIntervalNo", "0"))
                ' The validity dates are fixed literal strings rather than formatted Date values,
                ' so they do not change with the current culture.
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ValidityBegin", "1.1.1900"))
                xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ValidityEnd", "1.1.2100"))

                xmlRows.AppendChild(xmlRow)
            Next

            root.AppendChild(xmlRows)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:AppendGroupBItemElement_LoadAllocation", ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes one msm_BBoundary row for each feature that has a valid ToConnection; features
    ''' without one are skipped without a log entry. Skipped features still count toward the
    ''' progress percentage, because progress is based on the full list length.
    ''' </summary>
    Private Sub AppendGroupBBoundaryElement_PointInflow(ByVal xmlDoc As xml.XmlDocument, _
                                                        ByRef root As xml.XmlElement, _
                                                        ByRef ListOfFeatures As List(Of IFeature))
        Try
            Dim xmlRows As xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRow As xml.XmlElement = Nothing

            Dim iLast As Integer = ListOfFeatures.Count - 1
            Dim iPercentDone As Integer = 0

            unEdService.ProgressValue(iPercentDone)

            For i As Integer = 0 To iLast
                If CInt(100 * i / (iLast + 1)) <> iPercentDone Then
                    iPercentDone = CInt(100 * i / (iLast + 1))
                    unEdService.ProgressValue(iPercentDone)
                End If

                ' AndAlso stops before IsValid is read on a Nothing connection.
                ' AppendGroupBItemElement_PointInflow applies this same test, so each item row it
                ' writes has a boundary row here with a matching MUID.
                If ListOfFeatures(i).ToConnection IsNot Nothing AndAlso ListOfFeatures(i).ToConnection.IsValid Then
                    xmlRow = xmlDoc.CreateElement("R")
                    ' The feature's sellaTiaID is the boundary MUID, and NodeID is the FeatureID
                    ' of the object the feature connects to.
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "MUID", ListOfFeatures(i).sellaTiaID))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "NodeID", ListOfFeatures(i).ToConnection.FeatureID))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ApplyBoundaryNo", "1"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "GroupNo", "2"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "5"))
                    ' TypeNo 5, ConnectionTypeNo 3, IndividualConnectionNo 1 and NodeLoadTypeNo 1
                    ' together select units in the metadata rules. For an item row with TypeNo 1,
                    ' the first ConstantValue clause that matches is CubicMeterPerSecond, because
                    ' the earlier clauses need boundary TypeNo 1, IndividualConnectionNo 2 or
                    ' NodeLoadTypeNo 2.
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ConnectionTypeNo", "3"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "SourceLocationNo", "0"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "IndividualConnectionNo", "1"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "NodeLoadTypeNo", "1"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "CatchLoadNo", "0"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "OpenBoundaryNo", "0"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "DistributeNo", "0"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "Kmix", "0.5"))
                    ' Every point inflow gets load category 1, whereas the load-allocation
                    ' boundaries take their category from a list.
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "LoadCategoryNo", "1"))
                    xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "GridTypeNo", "1"))

                    xmlRows.AppendChild(xmlRow)
                End If
            Next

            ' As in the other row builders, root receives the rows only if the whole loop
            ' completes.
            root.AppendChild(xmlRows)
        Catch ex As Exception
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:AppendGroupBBoundaryElement_PointInflow", ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one msm_BItem row for each feature that passes the same ToConnection test used by
    ''' AppendGroupBBoundaryElement_PointInflow. The flow value comes from the feature's data row: a
    ''' constant in q_konst, or else a time-series name in c_ts_nazev. A missing column throws, is
    ''' logged, and leaves root without any of these rows.
    ''' </summary>
    Private Sub AppendGroupBItemElement_PointInflow(ByVal xmlDoc As xml.XmlDocument, _
                                                    ByRef root As xml.XmlElement, _
                                                    ByRef ListOfFeatures As List(Of IFeature))
        Try
            Dim xmlRows As xml.XmlElement = xmlDoc.CreateElement("Rows")
            Dim xmlRow As xml.XmlElement = Nothing

            Dim iLast As Integer = ListOfFeatures.Count - 1
            Dim iPercentDone As Integer = 0

            unEdService.ProgressValue(iPercentDone)

            For i As Integer = 0 To iLast
                If CInt(100 * i / (iLast + 1)) <> iPercentDone Then
                    iPercentDone = CInt(100 * i / (iLast + 1))
                    unEdService.ProgressValue(iPercentDone)
                End If

                If ListOfFeatures(i).ToConnection IsNot Nothing AndAlso ListOfFeatures(i).ToConnection.IsValid Then
                    xmlRow = xmlDoc.CreateElement("R")
                    With ListOfFeatures(i)
                        ' The suffix is i + 1, where i is the position in the full list, including
                        ' skipped features. If only features 0 and 2 are valid, their MUIDs end in
                        ' _1 and _3.
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "MUID", String.Format("{0}_{1}", .sellaTiaID, i + 1)))
                        ' A DBNull value in the "poznamka" column means the Description attribute
                        ' is left out entirely rather than written empty.
                        If .DataRow.Item("poznamka").GetType IsNot GetType(DBNull) Then
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "Description", .DataRow.Item("poznamka").ToString))
                        End If
                        ' BoundaryID is the bare sellaTiaID, the same value the boundary method
                        ' used as MUID, which links this item to that boundary.
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "BoundaryID", ListOfFeatures(i).sellaTiaID))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "BoundaryType", "5"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "TypeNo", "1"))

                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "LoadTypeNo", "3"))
                        ' The order of checks is the choice of variation. A non-null q_konst wins,
                        ' even if a time series is also named. Otherwise a non-null c_ts_nazev
                        ' gives a time-series item. If both are DBNull, neither VariationNo nor
                        ' any value attribute is written, and the row keeps only the fixed
                        ' attributes.
                        If .DataRow.Item("q_konst").GetType IsNot GetType(DBNull) Then
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "VariationNo", "1"))
                            ' With boundary TypeNo 5, ConnectionTypeNo 3, IndividualConnectionNo 1
                            ' and NodeLoadTypeNo 1, and item TypeNo 1, this constant falls under
                            ' the CubicMeterPerSecond clause of the ConstantValue unit rules.
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ConstantValue", GetSQLFormOfNumber(.DataRow.Item("q_konst"))))

                        ElseIf .DataRow.Item("c_ts_nazev").GetType IsNot GetType(DBNull) Then
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "VariationNo", "3"))
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "BridgeTypeNo", "2"))
                            ' TSConnection is the series name with ".dsf0" appended, so "Q1"
                            ' becomes "Q1.dsf0", while TimeseriesName below keeps the bare name.
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "TSConnection", String.Format("{0}.dsf0", CStr(.DataRow.Item("c_ts_nazev")))))
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "DataTypeName", "Discharge"))
                            xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "TimeseriesName", .DataRow.Item("c_ts_nazev").ToString))
                        End If

                        ' These attributes are written in every case, whichever value branch above
                        ' was taken or if neither was.
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "Fraction", "1"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "StartUpNo", "0"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "StartUpTime", "60"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "WholeFileNo", "1"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ValidityIntervalNo", "0"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ValidityBegin", "1.1.1900"))
                        xmlRow.Attributes.Append(CreateAttribute(xmlDoc, "ValidityEnd", "1.1.2100"))
                    End With

                    ' Only rows that passed the connection test are appended, so the number of
                    ' rows can be smaller than the number of features.
                    xmlRows.AppendChild(xmlRow)
                End If
            Next

            root.AppendChild(xmlRows)
        Catch ex As Exception
            ' Errors are logged under this method's name and not rethrown, leaving root without
            ' the item rows, while any boundary rows already appended remain.
            GlobalWriteError("unEdExportMikeUrbanSimpleXML:AppendGroupBItemElement_PointInflow", ex, "")
        End Try
    End Sub

 #End Region

#End Region

#End Region

End Module
