' Writes one transfer-out document as a fixed-width, 40-column plain-text file. Callers set the
' transaction properties (store codes, date, series, number, file path) and then call CreatePrint,
' which reads the header and detail XML through TransferoutHelper and fetches both stores' details
' through a stored procedure. It then writes, in order, the centered details of the store given by
' StoreCode, the item table, the totals and the details of the store given by ToStoreCode. The
' properties only fill private string fields that CreatePrint reads, so they must be set before
' the call. CreatePrint returns "1" on success, or an error message tagged with the last step
' reached.
Imports System.IO
Imports System.Linq
Imports System.Text
Imports Fennoren.Web.Help
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Shopaid
Imports Fennoren.Web.eshopaidTransferoutFormats
Imports Fennoren.Shopaid.Interfaces
Imports System.Xml
Public Class FirstStep
	Implements ITOPrint
	''' <summary>
	''' Every field is a String, even those behind Integer and Date properties, so Visual Basic's
	''' implicit conversion turns values to and from text in each getter and setter; a field holding
	''' non-numeric text makes an Integer getter throw.
	''' </summary>
	Private TOFilepath As String
	Private TOMode As String
	Private TOToStoreCode As String
	Private TOFromStoreCode As String
	''' <summary>
	''' Kept as the text form of the date, so CreatePrint passes this text, not a Date, to both
	''' queries and to Format2MMDDYYYY.
	''' </summary>
	Private TODate As String
	Private TOSeries As String
	Private TONumber As String
	Private TOType As String
	Public Property FilePath() As String Implements ITOPrint.FilePath
		Get
			Return TOFilepath
		End Get
		Set(ByVal value As String)
			TOFilepath = value
		End Set
	End Property
	Public Property ImagePath() As String Implements ITOPrint.ImagePath
		Get

		End Get
		Set(ByVal value As String)

		End Set
	End Property
	Public Property Mode() As String Implements ITOPrint.Mode
		Get
			Return TOMode
		End Get
		Set(ByVal value As String)
			TOMode = value
		End Set
	End Property
	''' <summary>
	''' This store's Precision sets the amount format, it is passed to the queries as FSCode, and
	''' its details head the printout.
	''' </summary>
	Public Property StoreCode() As Integer Implements ITOPrint.StoreCode
		Get
			Return TOFromStoreCode
		End Get
		Set(ByVal value As Integer)
			TOFromStoreCode = value
		End Set
	End Property
	Public Property TerminalNumber() As Integer Implements ITOPrint.TerminalNumber
		Get

		End Get
		Set(ByVal value As Integer)

		End Set
	End Property
	''' <summary>
	''' Passed to both queries as SCode and used for the store block printed after the totals.
	''' </summary>
	Public Property ToStoreCode() As Integer Implements ITOPrint.ToStoreCode
		Get
			Return TOToStoreCode
		End Get
		Set(ByVal value As Integer)
			TOToStoreCode = value
		End Set
	End Property
	''' <summary>
	''' The setter turns the Date into a string in the current culture and the getter parses it
	''' back, so a round trip depends on that culture.
	''' </summary>
	Public Property TransactionDate() As Date Implements ITOPrint.TransactionDate
		Get
			Return TODate
		End Get
		Set(ByVal value As Date)
			TODate = value
		End Set
	End Property
	Public Property TransactionNumber() As Integer Implements ITOPrint.TransactionNumber
		Get
			Return TONumber
		End Get
		Set(ByVal value As Integer)
			TONumber = value
		End Set
	End Property
	Public Property TransactionSeries() As String Implements ITOPrint.TransactionSeries
		Get
			Return TOSeries
		End Get
		Set(ByVal value As String)
			TOSeries = value
		End Set
	End Property
	Public Property [Type]() As String Implements ITOPrint.[Type]
		Get
			Return TOType
		End Get
		Set(ByVal value As String)
			TOType = value
		End Set
	End Property
	Public Sub New()

	End Sub
	''' <summary>
	''' Builds the whole file in one pass; the writer, the file stream and the connection are
	''' released in the Finally block whichever path ends the method.
	''' </summary>
	Public Function CreatePrint() As Object Implements ITOPrint.CreatePrint
		Dim streamWriter As StreamWriter = Nothing
		Dim fs As FileStream = Nothing
		Dim TStoreInfo As String = ""
		Dim StoreXmlNode, TStoreXmlNode As XmlNode
		Dim StoreXmlDoc, TStoreXmlDoc As XmlDocument
		TStoreXmlDoc = Nothing
		TStoreXmlNode = Nothing
		' Page width used to center the heading lines; it equals the 40 characters of
		' MaxLengthLine.
		Dim CompanyLength As Integer = 40
		Dim MaxLengthLine As String = "----------------------------------------"
		Dim HeaderString As String = ""
		' step1 records the stage reached so that an error message names where the print stopped;
		' result stays "1" unless the Catch replaces it.
		Dim step1 As String = "1"
		Dim result As String = "1"

		Dim dbcon As System.Data.Common.DbConnection = Fennoren.Web.Help.Helper.GetConnection

		Dim TransferoutHeader, TransferoutDetail As String

		Dim Transferout_Detail As XmlDocument
		Dim Transferout_Header As XmlDocument

		Dim HeaderXmlNode As XmlNode
		Dim DetailXmlNodes As XmlNodeList
		' The Open call sits before the Try, so a failure to open the connection escapes as an
		' exception instead of becoming the returned message.
		If dbcon.State <> ConnectionState.Open Then dbcon.Open()
		Try
			step1 = "3"

			' The store is loaded only for its Precision, which picks the number format passed to
			' both queries.
			Dim FStore As New Data4Sql.Store("StoreCode=" & TOFromStoreCode, dbcon)

			Dim Floatformatforprec As String = Fennoren.Web.Help.Helper.GetPrecision4FormatFnc(FStore.Precision)

			Dim prec4qty As String = Fennoren.Web.Help.Helper.GetPrecision4XtraReportQty(dbcon, False, TOFromStoreCode, False, Nothing, False, Nothing)
			Dim FileLocationPath As String = Fennoren.Web.Help.Helper.GetParentFolderName()
			step1 = "4"
			Dim param As New Hashtable
			param.Add("fDate", TODate)
			param.Add("gNumber", TONumber)
			param.Add("SCode", TOToStoreCode)
			param.Add("FSCode", TOFromStoreCode)

			' The helper returns XML text; its TransferOut node supplies NetQuantity and MRPValue
			' for the totals line.
			TransferoutHeader = TransferoutHelper.GetTransferOutCopyHeader4Print(dbcon, param, Floatformatforprec, prec4qty)

			Transferout_Header = New XmlDocument

			Transferout_Header.LoadXml(TransferoutHeader)


			' SelectSingleNode returns Nothing when the path is absent, and the failure then only
			' shows at the totals line, as an exception caught by the outer Catch.
			HeaderXmlNode = Transferout_Header.DocumentElement.SelectSingleNode("//TransferOutCopy/TransferOut")
			'getting the detail table
			step1 = "5"

			param = New Hashtable
			param.Add("gDate", TODate)
			param.Add("gNumber", TONumber)
			param.Add("SCode", TOToStoreCode)
			param.Add("FSCode", TOFromStoreCode)

			TransferoutDetail = TransferoutHelper.GetTransferOutCopyDetail4Print(dbcon, param, 0, Floatformatforprec, prec4qty)

			Transferout_Detail = New XmlDocument
			Transferout_Detail.LoadXml(TransferoutDetail)

			' An empty node list prints the headings and totals with no item rows.
			DetailXmlNodes = Transferout_Detail.DocumentElement.SelectNodes("//TransferOutDetails/TransferOutDetail")

			Dim storeinfo As String
			step1 = "6"
			' The result counts as XML only when it contains <StoreDetails>; any other text is
			' thrown as the error message, so it ends up in the returned result with step 6.
			storeinfo = Fennoren.Web.eshopaidTransferoutFormats.TransferoutHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", TOFromStoreCode)
			If storeinfo.Contains("<StoreDetails>") Then
				StoreXmlDoc = New XmlDocument
				StoreXmlDoc.LoadXml(storeinfo)
			Else
				Throw New ApplicationException(storeinfo & "-ssp_GetStoreDetails4PrintOut")
			End If
			StoreXmlNode = StoreXmlDoc.SelectSingleNode("//StoreDetails/Store")
			' The second store is fetched the same way; its details are printed at the end of the
			' file.
			TStoreInfo = Fennoren.Web.eshopaidTransferoutFormats.TransferoutHelper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", TOToStoreCode)
			If TStoreInfo.Contains("<StoreDetails>") Then
				TStoreXmlDoc = New XmlDocument
				TStoreXmlDoc.LoadXml(TStoreInfo)
			Else
				Throw New ApplicationException(TStoreInfo & "-ssp_GetStoreDetails4PrintOut")
			End If
			TStoreXmlNode = TStoreXmlDoc.SelectSingleNode("//StoreDetails/Store")
			step1 = "7"

			' CreateDirectory also builds any missing parent folders of the path.
			If Not Directory.Exists(TOFilepath) Then
				Directory.CreateDirectory(TOFilepath)
			End If
			' The name is the series followed by the number, e.g. series "TO" and number "125"
			' give TO125.Txt; FileMode.Create overwrites an earlier file of the same name.
			Dim PathFileWithName As String = TOFilepath & "\" & TOSeries & TONumber & ".Txt"
			fs = New FileStream(PathFileWithName, FileMode.Create, FileAccess.Write, FileShare.Write)

			' The writer buffers text, which reaches the file on Close in the Finally block, so a
			' failure partway still leaves the lines written so far.
			streamWriter = New StreamWriter(fs)
			step1 = "8"
			' Each heading line is centered with PadLeft(20 + length / 2). The / is floating
			' division, and the Double is rounded to even when converted to Integer: an
			' 11-character name gives 25.5, rounded to 26, so 15 spaces precede it. A name longer
			' than 40 characters gets no padding.
			If Not (StoreXmlNode.Attributes("StoreBrandName").Value Is Nothing OrElse StoreXmlNode.Attributes("StoreBrandName").Value = "") Then
				Dim sb As StringBuilder
				sb = New StringBuilder
				'Generating the header

				sb.Append(StoreXmlNode.Attributes("StoreBrandName").Value)
				streamWriter.WriteLine(sb.ToString.PadLeft((CompanyLength / 2) + (StoreXmlNode.Attributes("StoreBrandName").Value.Length / 2)))
			End If
			Dim Sb111, Sb222, Sb333 As StringBuilder
			Sb111 = New StringBuilder
			Sb222 = New StringBuilder
			Sb333 = New StringBuilder

			' Comparing Nothing with "" is True in Visual Basic, so these tests treat empty and
			' absent values alike. A missing attribute, however, makes Attributes(...) return
			' Nothing and .Value throw, which ends the print with step 8.
			If Not (StoreXmlNode.Attributes("Address1").Value = "" OrElse StoreXmlNode.Attributes("Address1").Value Is Nothing) Then
				' Address1 and Address2 end with a comma; Address3 closes the address without one.
				Sb111.Append(StoreXmlNode.Attributes("Address1").Value & ",")
				streamWriter.WriteLine(Sb111.ToString.PadLeft((CompanyLength / 2) + (Sb111.ToString.Length / 2)))
			End If
			Sb222 = New StringBuilder
			If Not (StoreXmlNode.Attributes("Address2").Value = "" OrElse StoreXmlNode.Attributes("Address2").Value Is Nothing) Then
				Sb222.Append(StoreXmlNode.Attributes("Address2").Value & ",")
				streamWriter.WriteLine(Sb222.ToString.PadLeft((CompanyLength / 2) + (Sb222.ToString.Length / 2)))
			End If
			Sb333 = New StringBuilder
			If Not (StoreXmlNode.Attributes("Address3").Value = "" OrElse StoreXmlNode.Attributes("Address3").Value Is Nothing) Then
				Sb333.Append(StoreXmlNode.Attributes("Address3").Value)
				streamWriter.WriteLine(Sb333.ToString.PadLeft((CompanyLength / 2) + (Sb333.ToString.Length / 2)))
			End If
			Dim sb1, sb2, sb3, sb4, sb5 As StringBuilder
			sb1 = New StringBuilder
			sb2 = New StringBuilder
			sb3 = New StringBuilder
			sb4 = New StringBuilder
			sb5 = New StringBuilder

			' City and pincode share one line when both are present; otherwise whichever exists is
			' printed alone, the pincode with a "Pincode - " label.
			If Not (StoreXmlNode.Attributes("CityName").Value = "" OrElse StoreXmlNode.Attributes("CityName").Value Is Nothing OrElse StoreXmlNode.Attributes("Pincode").Value = "" OrElse StoreXmlNode.Attributes("Pincode").Value Is Nothing) Then
				sb1.Append(StoreXmlNode.Attributes("CityName").Value)
				sb1.Append(" - " & StoreXmlNode.Attributes("Pincode").Value)
				streamWriter.WriteLine(sb1.ToString.PadLeft((CompanyLength / 2) + (sb1.ToString.Length / 2)))
			ElseIf Not (StoreXmlNode.Attributes("CityName").Value = "" OrElse StoreXmlNode.Attributes("CityName").Value Is Nothing) Then
				sb1.Append(StoreXmlNode.Attributes("CityName").Value)
				streamWriter.WriteLine(sb1.ToString.PadLeft((CompanyLength / 2) + (sb1.ToString.Length / 2)))
			ElseIf Not (StoreXmlNode.Attributes("Pincode").Value = "" OrElse StoreXmlNode.Attributes("Pincode").Value Is Nothing) Then
				sb1.Append("Pincode - " & StoreXmlNode.Attributes("Pincode").Value)
				streamWriter.WriteLine(sb1.ToString.PadLeft((CompanyLength / 2) + (sb1.ToString.Length / 2)))
			End If

			' Both numbers give "PH - landline/mobile"; otherwise the one present is printed with
			' its own label.
			If Not (StoreXmlNode.Attributes("LandLine").Value = "" OrElse StoreXmlNode.Attributes("LandLine").Value Is Nothing OrElse StoreXmlNode.Attributes("Mobile").Value = "" OrElse StoreXmlNode.Attributes("Mobile").Value Is Nothing) Then
				sb2.Append("PH - " & StoreXmlNode.Attributes("LandLine").Value)
				sb2.Append("/" & StoreXmlNode.Attributes("Mobile").Value)
				streamWriter.WriteLine(sb2.ToString.PadLeft((CompanyLength / 2) + (sb2.ToString.Length / 2)))
			ElseIf Not (StoreXmlNode.Attributes("Mobile").Value = "" OrElse StoreXmlNode.Attributes("Mobile").Value Is Nothing) Then
				sb2.Append("MOBILE -" & StoreXmlNode.Attributes("Mobile").Value)
				streamWriter.WriteLine(sb2.ToString.PadLeft((CompanyLength / 2) + (sb2.ToString.Length / 2)))
			ElseIf Not (StoreXmlNode.Attributes("LandLine").Value = "" OrElse StoreXmlNode.Attributes("LandLine").Value Is Nothing) Then
				sb2.Append("LANDLINE -" & StoreXmlNode.Attributes("LandLine").Value)
				streamWriter.WriteLine(sb2.ToString.PadLeft((CompanyLength / 2) + (sb2.ToString.Length / 2)))
			End If

			If Not (StoreXmlNode.Attributes("Fax").Value = "" OrElse StoreXmlNode.Attributes("Fax").Value Is Nothing) Then
				sb3.Append("  FAX - " & StoreXmlNode.Attributes("Fax").Value)
				streamWriter.WriteLine(sb3.ToString.PadLeft((CompanyLength / 2) + (sb3.ToString.Length / 2)))
			End If

			' With both numbers, TIN and CST go on two separate centered lines; otherwise only the
			' one present is printed.
			If Not (StoreXmlNode.Attributes("TINNumber").Value = "" OrElse StoreXmlNode.Attributes("TINNumber").Value Is Nothing OrElse StoreXmlNode.Attributes("CSTNumber").Value = "" OrElse StoreXmlNode.Attributes("CSTNumber").Value Is Nothing) Then
				sb4.Append("TIN NO-" & StoreXmlNode.Attributes("TINNumber").Value)
				streamWriter.WriteLine(sb4.ToString.PadLeft((CompanyLength / 2) + (sb4.ToString.Length / 2)))
				sb5 = New StringBuilder
				sb5.Append("  CST-" & StoreXmlNode.Attributes("CSTNumber").Value)
				streamWriter.WriteLine(sb5.ToString.PadLeft((CompanyLength / 2) + (sb5.ToString.Length / 2)))
			ElseIf Not (StoreXmlNode.Attributes("CSTNumber").Value = "" OrElse StoreXmlNode.Attributes("CSTNumber").Value Is Nothing) Then
				sb5.Append("  CST-" & StoreXmlNode.Attributes("CSTNumber").Value)
				streamWriter.WriteLine(sb5.ToString.PadLeft((CompanyLength / 2) + (sb5.ToString.Length / 2)))
			ElseIf Not (StoreXmlNode.Attributes("TINNumber").Value = "" OrElse StoreXmlNode.Attributes("TINNumber").Value Is Nothing) Then
				sb4.Append("TIN NO-" & StoreXmlNode.Attributes("TINNumber").Value)
				streamWriter.WriteLine(sb4.ToString.PadLeft((CompanyLength / 2) + (sb4.ToString.Length / 2)))
			End If
			streamWriter.WriteLine("")
			'**************************************************
			'printing first line
			'**************************************************

			step1 = "9"
			' The widths 10 + 10 + 8 + 12 add up to 40, the width of MaxLengthLine. PadRight
			' never truncates, so longer values push the line past 40.
			HeaderString = "TONumber:".PadRight(10)
			HeaderString += TONumber.PadRight(10)
			HeaderString += "TODate:".PadRight(8)
			HeaderString += Fennoren.Web.Help.Helper.Format2MMDDYYYY(TODate).PadRight(12)
			streamWriter.WriteLine(HeaderString)
			streamWriter.WriteLine("")
			streamWriter.WriteLine(MaxLengthLine)

			step1 = "10"
			HeaderString = ""
			' The column widths 15 + 3 + 14 + 8 add up to 40, and each detail row uses the same
			' widths, so values sit under these headings.
			HeaderString += "ProductName".PadRight(15)
			HeaderString += "Qty".PadLeft(3)
			HeaderString += "BarCode".PadLeft(14)
			HeaderString += "MRPTotal".PadLeft(8)
			streamWriter.WriteLine(HeaderString)
			streamWriter.WriteLine(MaxLengthLine)

			'**************************************************
			'printing details
			'**************************************************
			Dim DetailXmlNode As XmlNode
			Dim Name As String
			Dim nameLines, firstInd, chunkLength As Integer
			step1 = "11"
			' chunkLength is the number of characters of a product name on each wrapped line.
			chunkLength = 14
			For Each DetailXmlNode In DetailXmlNodes

				firstInd = 0
				Name = DetailXmlNode.Attributes("ProductName").Value

				' Math.Ceiling gives the count of 14-character pieces, e.g. a 30-character name
				' needs 3 lines: two full pieces and a last piece of 2 characters.
				nameLines = Math.Ceiling(Name.Length / chunkLength)

				'If ProductNamecompletesin 14 length then print name and Qty
				'Else    Print name and a few other information 
				If Name.Length > chunkLength Then
					'If Name.Length Mod 14 = 0 Then print name and Qty     Else Print special case
					Dim Tstep As Integer
					' Each piece except the last is written on a line of its own; only the last
					' line carries quantity, barcode and MRP total.
					For Tstep = 1 To nameLines
						Try
							If Tstep <> nameLines Then
								' LTrim drops spaces that start a piece, so a wrapped line can be
								' shorter than 14.
								HeaderString = LTrim(Name.Substring(firstInd, chunkLength))
								streamWriter.WriteLine(HeaderString)
								firstInd = firstInd + chunkLength
							ElseIf Tstep = nameLines Then
								'print name and Qty
								If Name.Length Mod chunkLength = 0 Then
									' Reached when the length is a multiple of 14, e.g. 28, so the
									' last piece is full and is printed here with the item values.
									HeaderString = LTrim(Name.Substring(firstInd, chunkLength)).PadRight(15)
									HeaderString += DetailXmlNode.Attributes("Quantity").Value.PadLeft(3)
									HeaderString += DetailXmlNode.Attributes("EANCode").Value.PadLeft(14)
									HeaderString += DetailXmlNode.Attributes("MRPTotal").Value.PadLeft(8)
									streamWriter.WriteLine(HeaderString)
									firstInd = firstInd + chunkLength
								Else
									' When the last chunk is shorter than 14,
									' Substring(firstInd, chunkLength) throws here. The Catch below
									' then writes the remainder together with the item values.
									HeaderString = LTrim(Name.Substring(firstInd, chunkLength))
									streamWriter.WriteLine(HeaderString)
									firstInd = firstInd + chunkLength
								End If
							End If
						Catch ex As Exception
							Dim lastChunkLength As Integer
							lastChunkLength = Name.Length Mod chunkLength
							' For a 30-character name, 30 Mod 14 = 2, so Substring(28, 2) gives
							' the last two characters, padded to 15 before the values. If the item
							' values themselves threw, the same reads fail again here and the
							' exception passes to the outer Catch.
							HeaderString = LTrim(Name.Substring(Name.Length - lastChunkLength, lastChunkLength)).PadRight(15)
							HeaderString += DetailXmlNode.Attributes("Quantity").Value.PadLeft(3)
							HeaderString += DetailXmlNode.Attributes("EANCode").Value.PadLeft(14)
							HeaderString += DetailXmlNode.Attributes("MRPTotal").Value.PadLeft(8)
							streamWriter.WriteLine(HeaderString)
						End Try
					Next
				Else
					' Names of 14 characters or fewer, including an empty one, take a single row.
					HeaderString = Name.PadRight(15)
					HeaderString += DetailXmlNode.Attributes("Quantity").Value.PadLeft(3)
					HeaderString += DetailXmlNode.Attributes("EANCode").Value.PadLeft(14)
					HeaderString += DetailXmlNode.Attributes("MRPTotal").Value.PadLeft(8)
					streamWriter.WriteLine(HeaderString)
				End If
			Next
			streamWriter.WriteLine(MaxLengthLine)
			streamWriter.WriteLine("")
			' The widths 15 + 3 + 22 also add up to 40, so MRPValue ends in the same column as the
			' MRPTotal values, whose barcode and MRP widths together make 22.
			HeaderString = "Total".PadRight(15)
			HeaderString += HeaderXmlNode.Attributes("NetQuantity").Value.PadLeft(3)

			HeaderString += HeaderXmlNode.Attributes("MRPValue").Value.PadLeft(22)
			streamWriter.WriteLine(HeaderString)

			streamWriter.WriteLine("")

			' This store's block is written left-aligned with no centering, and unlike the heading
			' block it has no city, pincode or phone lines.
			If Not (TStoreXmlNode.Attributes("StoreName").Value Is Nothing OrElse TStoreXmlNode.Attributes("StoreName").Value = "") Then
				Dim sb11 As StringBuilder
				sb11 = New StringBuilder
				sb11.Append("ToStoreName:")
				sb11.Append(TStoreXmlNode.Attributes("StoreName").Value)
				' WriteLine with a StringBuilder argument writes the builder's ToString text.
				streamWriter.WriteLine(sb11)

			End If


			Dim ToSb111, ToSb222, ToSb333 As StringBuilder
			ToSb111 = New StringBuilder
			ToSb222 = New StringBuilder
			ToSb333 = New StringBuilder

			If Not (TStoreXmlNode.Attributes("Address1").Value = "" OrElse TStoreXmlNode.Attributes("Address1").Value Is Nothing) Then
				ToSb111.Append(TStoreXmlNode.Attributes("Address1").Value & ",")
				streamWriter.WriteLine(ToSb111)
			End If

			If Not (TStoreXmlNode.Attributes("Address2").Value = "" OrElse TStoreXmlNode.Attributes("Address2").Value Is Nothing) Then
				ToSb222.Append(TStoreXmlNode.Attributes("Address2").Value & ",")
				streamWriter.WriteLine(ToSb222)
			End If

			If Not (TStoreXmlNode.Attributes("Address3").Value = "" OrElse TStoreXmlNode.Attributes("Address3").Value Is Nothing) Then
				ToSb333 = New StringBuilder
				ToSb333.Append(TStoreXmlNode.Attributes("Address3").Value)
				streamWriter.WriteLine(ToSb333)
			End If
			Dim ToSb4, ToSb5 As StringBuilder
			ToSb4 = New StringBuilder
			ToSb5 = New StringBuilder

			If Not (TStoreXmlNode.Attributes("TINNumber").Value = "" OrElse TStoreXmlNode.Attributes("TINNumber").Value Is Nothing OrElse TStoreXmlNode.Attributes("CSTNumber").Value = "" OrElse TStoreXmlNode.Attributes("CSTNumber").Value Is Nothing) Then
				ToSb4.Append("TIN NO-" & TStoreXmlNode.Attributes("TINNumber").Value)
				streamWriter.WriteLine(ToSb4)
				ToSb5 = New StringBuilder
				ToSb5.Append("  CST-" & TStoreXmlNode.Attributes("CSTNumber").Value)
				streamWriter.WriteLine(ToSb5)
			ElseIf Not (TStoreXmlNode.Attributes("CSTNumber").Value = "" OrElse TStoreXmlNode.Attributes("CSTNumber").Value Is Nothing) Then
				ToSb5.Append("  CST-" & TStoreXmlNode.Attributes("CSTNumber").Value)
				streamWriter.WriteLine(ToSb5)
			ElseIf Not (TStoreXmlNode.Attributes("TINNumber").Value = "" OrElse TStoreXmlNode.Attributes("TINNumber").Value Is Nothing) Then
				ToSb4.Append("TIN NO-" & TStoreXmlNode.Attributes("TINNumber").Value)
				streamWriter.WriteLine(ToSb4)
			End If

			' Nine empty lines end the file after the store details.
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")
			streamWriter.WriteLine("")

		Catch ex As Exception
			' The message names the step reached, e.g. a missing store attribute in the heading
			' gives "... - Error In FirstStep Print : 8".
			result = ex.Message & " - Error In FirstStep Print : " & step1
		Finally
			' Closing the writer flushes its buffer and also closes fs. The connection is closed
			' even if it was already open when obtained.
			If Not streamWriter Is Nothing Then streamWriter.Close()
			If Not fs Is Nothing Then fs.Close()
			If Not dbcon Is Nothing Then dbcon.Close()
		End Try
		' The value is the string "1" on success and the error text otherwise.
		Return result
	End Function
End Class
