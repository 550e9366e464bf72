''' <summary>
''' Measure lookups and incentive rules that Utils relies on.
''' </summary>
Module MeasureFuncs

    ''' <summary>
    ''' The measure type's Name from the MeasureType table, or "" for an unknown ID.
    ''' </summary>
    Public Function MeasureTypeIDToStr(ByVal iID As Integer) As String
        MeasureTypeIDToStr = SafeCStr(FirstValue(WorkingDatabase, "SELECT Name FROM MeasureType WHERE ID=?", iID))
    End Function

    Public Function LookupMeasureType(ByVal iMeasureID As Integer) As MeasureType
        LookupMeasureType = SafeCInt(FirstValue(WorkingDatabase, "SELECT MeasureTypeID FROM Measure WHERE ID=?", iMeasureID))
    End Function

    Public Function getElectricRate(ByVal iProjectID As Integer) As Double
        getElectricRate = SafeCDbl(FirstValue(WorkingDatabase, "SELECT ElectricRate FROM Project WHERE ID=?", iProjectID))
    End Function

    Public Function getMeasureCost(ByVal iMeasureID As Integer) As Double
        getMeasureCost = SafeCDbl(FirstValue(WorkingDatabase, "SELECT Cost FROM Measure WHERE ID=?", iMeasureID))
    End Function

    Public Function getMeasureIncentive(ByVal iMeasureID As Integer) As Double
        getMeasureIncentive = SafeCDbl(FirstValue(WorkingDatabase, "SELECT Incentive FROM Measure WHERE ID=?", iMeasureID))
    End Function

    ''' <summary>
    ''' The part of the gross incentive that the program does not pay: the incentive is capped at
    ''' 50% of the measure's cost, so cost 10000 and incentive 6000 give 1000, and incentive 3000
    ''' gives 0.
    ''' </summary>
    Public Function getMeasureCostAdjustment(ByVal measureCost As Double, ByVal grossIncentive As Double, ByVal measureType As MeasureType, ByVal calcMethod As CalcMethod) As Double
        getMeasureCostAdjustment = Math.Max(0.0#, grossIncentive - 0.5 * measureCost)
    End Function

    Public Function getMeasureCostAdjustment(ByVal iMeasureID As Integer) As Double
        Dim rs As ADODB.Recordset = ExecuteParams(WorkingDatabase, "SELECT Cost, Incentive, MeasureTypeID, CalcMethod FROM Measure WHERE ID=?", iMeasureID)
        If Not rs.EOF Then
            getMeasureCostAdjustment = getMeasureCostAdjustment(SafeCDbl(rs("Cost")), SafeCDbl(rs("Incentive")), SafeCInt(rs("MeasureTypeID")), SafeCInt(rs("CalcMethod")))
        End If
        rs.Close()
    End Function

End Module

''' <summary>
''' A Hashtable filled from a two-column table (column 0 the key, column 1 the value) that also
''' looks up from a value to its key.
''' </summary>
Public Class BidirHashtable
    Inherits Hashtable

    Public Sub New(ByVal table(,) As Object)
        Dim i As Integer
        For i = 0 To table.GetUpperBound(0)
            Add(table(i, 0), table(i, 1))
        Next
    End Sub

    ''' <summary>
    ''' The key of the first entry holding the value, or Nothing.
    ''' </summary>
    Public Function ReverseLookup(ByVal value As Object) As Object
        Dim entry As DictionaryEntry
        ReverseLookup = Nothing
        For Each entry In Me
            If entry.Value.Equals(value) Then Return entry.Key
        Next
    End Function

End Class

Module LowSHGCWindowsMeasureFuncs

    ''' <summary>
    ''' An HVAC type of a building, as a combo item: ValueMember ID, DisplayMember Description.
    ''' </summary>
    Public Class HVACBuildingType
        Public Property ID As Integer
        Public Property Description As String

        Public Sub New(ByVal iID As Integer, ByVal sDescription As String)
            ID = iID
            Description = sDescription
        End Sub
    End Class

End Module

Module CalcResults

    ''' <summary>
    ''' Calculation results of a measure, baseline and proposed.
    ''' </summary>
    Public Structure CALC_RESULTS
        Public dBaselineHourFL As Double
        Public dBaselineHourMod As Double
        Public dBaselineKW As Double
        Public dBaselineKWH As Double
        Public dBaselineTherms As Double
        Public dProposedHourFL As Double
        Public dProposedHourMod As Double
        Public dProposedKW As Double
        Public dProposedKWH As Double
        Public dProposedTherms As Double
    End Structure

End Module
