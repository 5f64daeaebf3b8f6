' Stand-in for the host's library Fennoren.Web.Help: the Helper members that the plug-in calls,
' on the SQLite database that the setting SHOPAID_DB names (else shopaid.db in the current folder).
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Fennoren.Web.Help
	Public NotInheritable Class Helper
		Private Sub New()
		End Sub

		''' <summary>A new, closed connection to the database; the caller opens and closes it.</summary>
		Public Shared Function GetConnection() As DbConnection
			Dim path As String = Environment.GetEnvironmentVariable("SHOPAID_DB")
			If String.IsNullOrEmpty(path) Then path = "shopaid.db"
			Return New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")
		End Function

		''' <summary>The number format with that many decimals: "0" for 0, "0.00" for 2.</summary>
		Public Shared Function GetPrecision4FormatFnc(ByVal precision As Integer) As String
			If precision <= 0 Then Return "0"
			Return "0." & New String("0"c, precision)
		End Function

		''' <summary>The quantity format of the store, from its QuantityPrecision.</summary>
		Public Shared Function GetPrecision4XtraReportQty(ByVal dbcon As DbConnection, ByVal forReport As Boolean, ByVal storeCode As Integer, ByVal forTerminal As Boolean, ByVal terminalNumber As Object, ByVal forUser As Boolean, ByVal userCode As Object) As String
			Return GetPrecision4FormatFnc(GetStorePrecision(dbcon, "QuantityPrecision", storeCode))
		End Function

		''' <summary>The parent folder of the running program's folder.</summary>
		Public Shared Function GetParentFolderName() As String
			Return Directory.GetParent(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)).FullName
		End Function

		Public Shared Function Format2MMDDYYYY(ByVal value As Date) As String
			Return value.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
		End Function

		''' <summary>One precision column of the store's row; fails when there is no such store.</summary>
		Friend Shared Function GetStorePrecision(ByVal dbcon As DbConnection, ByVal column As String, ByVal storeCode As Integer) As Integer
			Using cmd As DbCommand = dbcon.CreateCommand()
				cmd.CommandText = "SELECT " & column & " FROM Store WHERE StoreCode = @StoreCode"
				AddParameter(cmd, "@StoreCode", storeCode)
				Dim precision As Object = cmd.ExecuteScalar()
				If precision Is Nothing Then Throw New ApplicationException("No store " & storeCode)
				Return Convert.ToInt32(precision)
			End Using
		End Function

		Friend Shared Sub AddParameter(ByVal cmd As DbCommand, ByVal name As String, ByVal value As Object)
			Dim p As DbParameter = cmd.CreateParameter()
			p.ParameterName = name
			p.Value = value
			cmd.Parameters.Add(p)
		End Sub
	End Class
End Namespace
