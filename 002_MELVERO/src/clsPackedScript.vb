Namespace Global.MELVEROConnection
    ''' <summary>
    ''' A script put together in code: its name, notes, GUID and steps, packed into one lt_scripts row.
    ''' The steps are kept in a DataSet and stored as its XML.
    ''' </summary>
    Public Class clsPackedScript
        ''' <summary>
        ''' Stays Nothing until InitializeScriptDataSet runs, so AddScriptStep and
        ''' BuildLtScriptsInsertStatement must follow that call or fail with a
        ''' NullReferenceException.
        ''' </summary>
        Private m_Steps As DataSet
        Private m_ScriptGuid As String = ""

        Public Property ScriptName As String = ""
        Public Property ScriptNotes As String = ""

        ''' <summary>
        ''' Calling this again replaces the DataSet and drops every step added so far.
        ''' </summary>
        Public Sub InitializeScriptDataSet()
            m_Steps = New DataSet("Script")
            ' Columns are added in the exact order in which AddScriptStep passes its values,
            ' because Rows.Add maps values by position.
            Dim table As DataTable = m_Steps.Tables.Add("ScriptStep")
            table.Columns.Add("StepType", GetType(Integer))
            table.Columns.Add("FunctionID", GetType(Integer))
            For i As Integer = 1 To 5
                table.Columns.Add("Param" & i, GetType(String))
            Next
            table.Columns.Add("ContinueOnFailure", GetType(Integer))
            table.Columns.Add("OsLimit", GetType(Integer))
            table.Columns.Add("Indentation", GetType(Integer))
            table.Columns.Add("Sort", GetType(Integer))
        End Sub

        Public Sub AddScriptStep(ByVal StepType As Integer, ByVal FunctionID As Integer, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, ByVal ContinueOnFailure As Integer, ByVal OsLimit As Integer, ByVal Indentation As Integer, ByVal Sort As Integer)
            m_Steps.Tables(0).Rows.Add(StepType, FunctionID, Param1, Param2, Param3, Param4, Param5, ContinueOnFailure, OsLimit, Indentation, Sort)
        End Sub

        Public Sub ModifyScriptGuid(ByVal ScriptGuid As String)
            m_ScriptGuid = ScriptGuid
        End Sub

        ''' <summary>
        ''' Each value goes through MELVERO.CheckString together with the text that follows it:
        ''' commas between the four values, and the closing parenthesis after the last. ScriptData
        ''' is the steps' XML from GetXml, which carries no schema.
        ''' </summary>
        Public Function BuildLtScriptsInsertStatement() As String
            Return "INSERT INTO lt_scripts (ScriptName, ScriptNotes, ScriptGuid, ScriptData) VALUES (" & _
                MELVERO.CheckString(ScriptName, ",") & MELVERO.CheckString(ScriptNotes, ",") & MELVERO.CheckString(m_ScriptGuid, ",") & MELVERO.CheckString(m_Steps.GetXml(), ")")
        End Function
    End Class
End Namespace
