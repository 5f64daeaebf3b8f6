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
			Precision = Helper.GetStorePrecision(dbcon, "AmountPrecision", Integer.Parse(parts(1)))
		End Sub
	End Class
End Namespace
