Imports Applications.namespace1

''' <summary>
''' Opens the data helpers on the SQL Server stand-in that tests/run starts on 127.0.0.1; each
''' database name is a new database made from src/Schema.sql.
''' </summary>
Module SqlStandIn
    Public Const Server As String = "127.0.0.1"

    Function NewDatabaseName() As String
        Return "t" & Guid.NewGuid().ToString("N")
    End Function

    Function OpenDatabase() As SqlConnectDatabase
        Return New SqlConnectDatabase(Server, NewDatabaseName(), "tester", "secret")
    End Function

    ''' <summary>A combo box on a shown form, as the fillers that drop the list down need.</summary>
    Function NewCombo() As ComboBox
        Dim f As New Form
        Dim cmb As New ComboBox
        f.Controls.Add(cmb)
        f.Show()
        Return cmb
    End Function

    Function Items(ByVal cmb As ComboBox) As String()
        Return cmb.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
    End Function
End Module

''' <summary>
''' Base of the data helper tests: each runs through SqlConnectDatabase (SqlClient) and through
''' SqlConnect (ODBC over FreeTDS), late bound, both on the SQL Server stand-in.
''' </summary>
Public MustInherit Class DataHelperTests
    Protected ReadOnly UsesOdbc As Boolean
    Protected ReadOnly db As Object

    Protected Sub New(ByVal odbc As Boolean)
        UsesOdbc = odbc
        db = If(odbc, New SqlConnect(Server, NewDatabaseName(), "tester", "secret"), OpenDatabase())
    End Sub

    Protected Sub Seed(ByVal sql As String)
        If UsesOdbc Then db.OdbcNonQuery(sql) Else db.SqlNonQuery(sql)
    End Sub

    Protected Function Scalar(ByVal sql As String) As Object
        Return If(UsesOdbc, db.OdbcScalarQuery(sql), db.SqlScalarQuery(sql))
    End Function
End Class
