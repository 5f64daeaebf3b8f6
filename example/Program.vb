' Does the host program's part and no more: creates the plug-in as an ITOPrint, sets the transfer
' from the command line, calls CreatePrint and prints what it returns.
Imports System.Globalization
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.TO.Transaction

Module Program
	Function Main(ByVal args As String()) As Integer
		If args.Length <> 6 Then
			Console.Error.WriteLine("usage: Example.exe StoreCode ToStoreCode yyyy-MM-dd Number Series FilePath")
			Return 2
		End If
		Dim print As ITOPrint = New FirstStep()
		print.StoreCode = Integer.Parse(args(0))
		print.ToStoreCode = Integer.Parse(args(1))
		print.TransactionDate = Date.ParseExact(args(2), "yyyy-MM-dd", CultureInfo.InvariantCulture)
		print.TransactionNumber = Integer.Parse(args(3))
		print.TransactionSeries = args(4)
		print.FilePath = args(5)
		Console.WriteLine(print.CreatePrint())
		Return 0
	End Function
End Module
