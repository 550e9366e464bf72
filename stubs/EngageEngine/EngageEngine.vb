' Plain stand-in for the external energy-analysis engine: it runs no simulation.

Namespace EngageEngine

    Public Class EngageEngine
        ''' <summary>The loaded measure's ID, 0 when none is loaded.</summary>
        Public Property EngageMeasure As Integer
        Public Property ShowProgressDialog As Boolean
        Public Property OwningForm As Form
        Public Property AnalysisCancelled As Boolean
        Public ReadOnly Property CalcResults As New MeasureResults

        Public Sub LoadMeasureInfo(ByVal iMeasureID As Integer)
            EngageMeasure = iMeasureID
        End Sub

        ''' <summary>Gives zero savings and is never cancelled.</summary>
        Public Sub StartMsrAnalysis()
            CalcResults.ClearResults()
            AnalysisCancelled = False
        End Sub
    End Class

    Public Class MeasureResults
        Public SavedKWh As Double
        Public SavedKW As Double
        Public SavedTherms As Double

        Public Sub ClearResults()
            SavedKWh = 0
            SavedKW = 0
            SavedTherms = 0
        End Sub

        Public Sub SaveMeasureResults(ByVal measureID As Integer, ByVal conn As ADODB.Connection)
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = conn
            cmd.CommandText = "UPDATE Measure SET SavedKWh=?, SavedKW=?, SavedTherms=? WHERE ID=?"
            cmd.Execute(, New Object() {SavedKWh, SavedKW, SavedTherms, measureID})
        End Sub
    End Class

End Namespace
