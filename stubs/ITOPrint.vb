' Stand-in for the host program's interface Fennoren.Shopaid.Interfaces.ITOPrint, the one a
' TO print plug-in implements: the members FirstStep implements, and no others.
Namespace Fennoren.Shopaid.Interfaces
	Public Interface ITOPrint
		Property FilePath() As String
		Property ImagePath() As String
		Property Mode() As String
		Property StoreCode() As Integer
		Property TerminalNumber() As Integer
		Property ToStoreCode() As Integer
		Property TransactionDate() As Date
		Property TransactionNumber() As Integer
		Property TransactionSeries() As String
		Property [Type]() As String
		Function CreatePrint() As Object
	End Interface
End Namespace
