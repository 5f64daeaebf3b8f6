Imports System.IO
Imports Fennoren.Shopaid.Interfaces
Imports Mono.Data.Sqlite
Imports Xunit

Public Class FirstStepTests
	''' <summary>
	''' Each test gets a fresh instance, because xUnit constructs the class once per test, so every
	''' test has its own random temp folder and its own database file.
	''' </summary>
	Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

	Public Sub New()
		Directory.CreateDirectory(folder)
		Dim db As String = Path.Combine(folder, "shopaid.db")
		' Helper.GetConnection reads this variable, so FirstStep's queries reach this file. It
		' opens with FailIfMissing, so the file must exist first; the connection below creates it.
		Environment.SetEnvironmentVariable("SHOPAID_DB", db)
		Using con As New SqliteConnection("Data Source=" & db)
			con.Open()
			Using cmd As SqliteCommand = con.CreateCommand()
				' The shopaid.sql schema must sit beside the test binaries. Stores 2 to 4 leave
				' different columns NULL to drive each form of the store lines. The transfer rows
				' match Print's from-store and to-store codes, so transfers 7, 8 and 9 each have a
				' different pair of stores.
				cmd.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "shopaid.sql")) & "
INSERT INTO Store VALUES (1, 'North Store', 'NORTH MART', '12 Hill Road', 'Block B', 'Near Park', 'Pune', '411001', '020-555', '98765', '020-556', 'T1', 'C1', 2, 0);
INSERT INTO Store VALUES (2, 'South Store', NULL, '4 Lake St', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 'T2', 'C2', 2, 0);
INSERT INTO Store VALUES (3, 'East Store', 'EAST', NULL, NULL, NULL, 'Nashik', NULL, NULL, '91234', NULL, NULL, 'C3', 2, 0);
INSERT INTO Store VALUES (4, 'West Store', 'WEST', NULL, NULL, NULL, NULL, '400001', '022-777', NULL, NULL, 'T4', NULL, 2, 0);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 7, 1, 2, 1, 'Soap', '8901', 2, 10.5);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 7, 1, 2, 2, 'Basmati Rice Premium 5kg', '8902', 1, 450);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 8, 3, 2, 1, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ12', '8903', 3, 5);
INSERT INTO TransferOutLine VALUES ('2026-12-16', 9, 4, 1, 1, 'Tea', '8904', 1, 99);"
				cmd.ExecuteNonQuery()
			End Using
		End Using
	End Sub

	''' <summary>
	''' Sets the properties the way the host would and returns CreatePrint's result as text, which
	''' is "1" when a printout is written.
	''' </summary>
	Private Function Print(ByVal fromStore As Integer, ByVal toStore As Integer, ByVal number As Integer) As String
		Dim job As ITOPrint = New FirstStep()
		job.StoreCode = fromStore
		job.ToStoreCode = toStore
		' VB date literals are month/day/year, so this is the date of every seeded transfer line.
		job.TransactionDate = #12/16/2026#
		job.TransactionNumber = number
		job.TransactionSeries = "TO"
		job.FilePath = Path.Combine(folder, "out")
		Return job.CreatePrint().ToString()
	End Function

	Private Function Printout(ByVal number As Integer) As String()
		' The printout is named from the series and the number, for example TO7.Txt, inside the
		' FilePath folder.
		Return File.ReadAllLines(Path.Combine(folder, "out", "TO" & number & ".Txt"))
	End Function

	<Fact>
	Public Sub PrintsTheTransferAsA40ColumnText()
		Assert.Equal("1", Print(1, 2, 7))
		' Line values are quantity × MRP: 2 × 10.5 = 21.00 and 1 × 450 = 450.00, so the totals are
		' 3 and 471.00. A name longer than 14 characters breaks after "Basmati Rice P", and the
		' numbers go on the continuation line.
		Assert.Equal({
			"               NORTH MART",
			"             12 Hill Road,",
			"                Block B,",
			"               Near Park",
			"             Pune - 411001",
			"           PH - 020-555/98765",
			"               FAX - 020-556",
			"               TIN NO-T1",
			"                  CST-C1",
			"",
			"TONumber: 7         TODate: 12/16/2026  ",
			"",
			New String("-"c, 40),
			"ProductName    Qty       BarCodeMRPTotal",
			New String("-"c, 40),
			"Soap             2          8901   21.00",
			"Basmati Rice P",
			"remium 5kg       1          8902  450.00",
			New String("-"c, 40),
			"",
			"Total            3                471.00",
			"",
			"ToStoreName:South Store",
			"4 Lake St,",
			"TIN NO-T2",
			"  CST-C2",
			"", "", "", "", "", "", "", "", ""
		}, Printout(7))
	End Sub

	<Fact>
	Public Sub ReportsTheStepWhereAPrintFails()
		' No store 99 exists, so the result names the step that failed, and no printout file is
		' left.
		Dim result As String = Print(1, 99, 7)
		Assert.EndsWith("- Error In FirstStep Print : 6", result)
		Assert.False(File.Exists(Path.Combine(folder, "out", "TO7.Txt")))
	End Sub

	<Fact>
	Public Sub PrintsEachFormOfTheStoreLinesAndAlignsWrappedNames()
		Assert.Equal("1", Print(3, 2, 8))
		Dim lines As String() = Printout(8)
		Assert.Equal("                 Nashik", lines(1))
		Assert.Equal("             MOBILE -91234", lines(2))
		Assert.Equal("                  CST-C3", lines(3))
		' The 28-character name splits into exactly two 14-character lines, and 3 × 5 gives 15.00.
		Assert.Equal("ABCDEFGHIJKLMN", lines(10))
		Assert.Equal("OPQRSTUVWXYZ12   3          8903   15.00", lines(11))

		Assert.Equal("1", Print(4, 1, 9))
		lines = Printout(9)
		Assert.Equal("            Pincode - 400001", lines(1))
		Assert.Equal("           LANDLINE -022-777", lines(2))
		Assert.Equal("               TIN NO-T4", lines(3))
		Assert.Equal("", lines(4))
	End Sub
End Class
