' Stand-in for the host's library Fennoren.Shopaid.Data4Sql: the Store row, loaded by a
' "StoreCode=<n>" filter over an open connection.
Imports System.Data.Common
Imports Fennoren.Web.Help

Namespace Fennoren.Shopaid.Data4Sql
	Public Class Store
		''' <summary>The number of decimals for amounts.</summary>
		Public ReadOnly Property Precision As Integer

		Public Sub New(ByVal filter As String, ByVal dbcon As DbConnection)
			Dim parts As String() = filter.Split("="c)
			If parts.Length <> 2 OrElse parts(0).Trim() <> "StoreCode" Then Throw New ArgumentException("Unsupported store filter: " & filter)
			Using cmd As DbCommand = dbcon.CreateCommand()
				cmd.CommandText = "SELECT AmountPrecision FROM Store WHERE StoreCode = @StoreCode"
				Helper.AddParameter(cmd, "@StoreCode", Integer.Parse(parts(1)))
				Dim value As Object = cmd.ExecuteScalar()
				If value Is Nothing Then Throw New ApplicationException("No store for " & filter)
				Precision = Convert.ToInt32(value)
			End Using
		End Sub
	End Class
End Namespace
