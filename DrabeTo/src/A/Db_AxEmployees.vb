Imports DrabeTo
Imports System.Data.SqlClient
Imports System.Windows

Namespace Global.A

  ''' <summary>
  ''' Reads and writes AxEmployee records through DataStorageLibrary.SqlDbUtilities, using the
  ''' connection string stored by CreateDataBase. Reads hide rows whose SoftDeleted flag is set, and
  ''' writes report failure as False instead of throwing.
  ''' </summary>
  Friend Class Db_AxEmployees
    Implements IData_AxEmployees


    Private Const TableName As String = "PersonsInfo"

    ''' <summary>
    ''' Connection string shared by every query. Only CreateDataBase assigns it, so CreateDataBase
    ''' has to run before the other methods.
    ''' </summary>
    Private sqlCon As String


#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Runs Q1 without parameters and wraps each row in an AxEmployee, skipping soft-deleted rows.
    ''' For the rest it copies ID, RefName, RefText1, RefText2 and RefTimeStamp into a new
    ''' ItemReference. If the query throws, the error is shown in a message box and an empty list is
    ''' returned rather than Nothing.
    ''' </summary>
    Public Function GetReferences(Optional startindex As UInt32 = 0, Optional stopindex As UInt32 = &H7FFFFFFF) As System.Collections.Generic.List(Of DataStorageLibrary.ItemReference) Implements IData_AxEmployees.GetReferences
      Dim sqlGetString As String = SqlStrings.Q1
      Dim dt As DataTable
      Try
        dt = DataStorageLibrary.SqlDbUtilities.GetDataTable(sqlCon, sqlGetString)
      Catch ex As Exception
        dt = Nothing
        MessageBox.Show(SqlStrings.E2 + ex.ToString)
      End Try

      Dim references As New List(Of DataStorageLibrary.ItemReference)

      If dt IsNot Nothing Then
        For Each row As DataRow In dt.Rows
          Dim qRef As New AxEmployee(row)
          If Not qRef.SoftDeleted Then
            Dim ref As New DataStorageLibrary.ItemReference
            ref.ID = qRef.ID
            ref.RefName = qRef.RefName
            ref.RefText1 = qRef.RefText1
            ref.RefText2 = qRef.RefText2
            ref.RefTimeStamp = qRef.RefTimeStamp
            references.Add(ref)
          End If
        Next
      End If

      Return references
    End Function

    Public Function GetSingle(id As String) As AxEmployee Implements IData_AxEmployees.GetSingle
      ' The id goes in through the @id parameter appended to Q3, not by concatenation into the SQL
      ' text.
      Dim sqlGetString As String = SqlStrings.Q3 + "@id"
      Dim sqlParams As New List(Of SqlParameter)()
      sqlParams.Add(New SqlParameter("@id", id))
      Dim dt As DataTable
      Try
        dt = DataStorageLibrary.SqlDbUtilities.GetDataTable(sqlCon, sqlGetString, sqlParams)
      Catch ex As Exception
        dt = Nothing
      End Try

      ' Only the first row counts. A failed query, no rows and a soft-deleted row all end in
      ' Nothing, so callers cannot tell these cases apart.
      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
        Dim emp As New AxEmployee(dt.Rows(0))
        If Not emp.SoftDeleted Then
          Return emp
        End If
      End If

      Return Nothing

    End Function

    Public Function Add(emp As AxEmployee, updateifexists As Boolean) As Boolean Implements IData_AxEmployees.Add

      If emp IsNot Nothing Then
        Dim sqlInsertString As String = SqlStrings.CommandBase
        Dim sqlUpdateString As String = SqlStrings.CommandBase
        Dim sqlParams As New List(Of SqlParameter)()
        Dim accNumEntries As Integer = 0

        Try
          ' The employee fills in both command texts and the parameter list. The insert text then
          ' runs without parameters, and its scalar result, converted with Convert.ToInt32,
          ' decides whether the update follows.
          emp.GetSaveNewInstructions(SqlStrings.PersonsInfoTable, sqlInsertString, sqlUpdateString, sqlParams)
          accNumEntries = Convert.ToInt32(DataStorageLibrary.SqlDbUtilities.ExecuteScalar(sqlCon, sqlInsertString))
        Catch ex As Exception
          accNumEntries = 0
          Return False
        End Try

        ' A scalar of 0, or Nothing (Convert.ToInt32 turns Nothing into 0), skips the update and
        ' returns False. Any other value, for example 1, runs the parameterised update.
        If accNumEntries <> 0 Then
          Try
            DataStorageLibrary.SqlDbUtilities.ExecuteNonQuery(sqlCon, sqlUpdateString, sqlParams)
            Return True
          Catch ex As Exception
            Return False
          End Try

        End If
      End If

      Return False
    End Function

    Public Function Update(emp As AxEmployee) As Boolean Implements IData_AxEmployees.Update
      If emp IsNot Nothing Then
        Dim sqlUpdateString As String = SqlStrings.CommandBase

        Dim sqlParams As New List(Of SqlParameter)()
        Try
          ' The employee builds the whole update text and its parameters. An exception from
          ' building or from running the command yields False.
          emp.GetSaveInstructions(SqlStrings.PersonsInfoTable, sqlUpdateString, sqlParams)
          DataStorageLibrary.SqlDbUtilities.ExecuteNonQuery(sqlCon, sqlUpdateString, sqlParams)
          Return True
        Catch ex As Exception
          Return False
        End Try
      End If
      Return False
    End Function

    Public Function Delete(emp As AxEmployee) As Boolean Implements IData_AxEmployees.Delete

      If emp IsNot Nothing Then
        Dim sqlDeleteString As String = SqlStrings.D1 + "@id"
        Dim sqlParams As New List(Of SqlParameter)()
        sqlParams.Add(New SqlParameter("@id", emp.ID))

        Try
          DataStorageLibrary.SqlDbUtilities.ExecuteNonQuery(sqlCon, sqlDeleteString, sqlParams)
          Return True
        Catch ex As Exception
          Return False
        End Try
      End If
      Return False
    End Function

    Friend Function CreateDataBase(datac As String) As Boolean
      ' The connection string is stored before table creation is tried, so it stays set even when
      ' creation fails and the error goes to a message box.
      sqlCon = datac

      Try
        Dim sqlCreateDb As String = AxEmployee.GetInstructionsForTable(SqlStrings.PersonsInfoTable)
        DataStorageLibrary.SqlDbUtilities.ExecuteNonQuery(sqlCon, sqlCreateDb)
        Return True
      Catch ex As Exception
        MessageBox.Show(SqlStrings.E3 + ex.ToString)
        Return False
      End Try
    End Function
#End Region

  End Class

End Namespace
