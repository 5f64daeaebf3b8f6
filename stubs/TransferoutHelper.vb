' Stand-in for the host's library Fennoren.Web.eshopaidTransferoutFormats: the TransferoutHelper
' members that the plug-in calls, answering as XML from the SQLite tables of shopaid.sql.
Imports System.Collections
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports Fennoren.Web.Help

Namespace Fennoren.Web.eshopaidTransferoutFormats
	Public NotInheritable Class TransferoutHelper
		Private Sub New()
		End Sub

		Private Const TransferWhere As String = " FROM TransferOutLine WHERE TODate = @TODate AND TONumber = @TONumber AND ToStoreCode = @ToStoreCode AND FromStoreCode = @FromStoreCode"

		Private Shared ReadOnly StoreColumns As String() = {"StoreName", "StoreBrandName", "Address1", "Address2", "Address3", "CityName", "Pincode", "LandLine", "Mobile", "Fax", "TINNumber", "CSTNumber"}

		''' <summary>
		''' The transfer's totals: param holds "fDate", "gNumber", "SCode" (receiving store) and
		''' "FSCode" (sending store). No TransferOut element when the transfer has no lines.
		''' </summary>
		Public Shared Function GetTransferOutCopyHeader4Print(ByVal dbcon As DbConnection, ByVal param As Hashtable, ByVal amountFormat As String, ByVal qtyFormat As String) As String
			Using cmd As DbCommand = TransferCommand(dbcon, "SELECT COUNT(*), SUM(Quantity), SUM(Quantity * MRP)" & TransferWhere, param, "fDate"),
			      reader As DbDataReader = cmd.ExecuteReader()
				Return WriteXml("TransferOutCopy",
					Sub(writer)
						reader.Read()
						If reader.GetInt64(0) = 0 Then Return
						writer.WriteStartElement("TransferOut")
						writer.WriteAttributeString("NetQuantity", reader.GetDouble(1).ToString(qtyFormat, CultureInfo.InvariantCulture))
						writer.WriteAttributeString("MRPValue", reader.GetDouble(2).ToString(amountFormat, CultureInfo.InvariantCulture))
						writer.WriteEndElement()
					End Sub)
			End Using
		End Function

		''' <summary>The transfer's lines in line order: param holds "gDate", "gNumber", "SCode" and "FSCode".</summary>
		Public Shared Function GetTransferOutCopyDetail4Print(ByVal dbcon As DbConnection, ByVal param As Hashtable, ByVal printType As Integer, ByVal amountFormat As String, ByVal qtyFormat As String) As String
			Using cmd As DbCommand = TransferCommand(dbcon, "SELECT ProductName, EANCode, Quantity, Quantity * MRP" & TransferWhere & " ORDER BY LineNumber", param, "gDate"),
			      reader As DbDataReader = cmd.ExecuteReader()
				Return WriteXml("TransferOutDetails",
					Sub(writer)
						While reader.Read()
							writer.WriteStartElement("TransferOutDetail")
							writer.WriteAttributeString("ProductName", reader.GetString(0))
							writer.WriteAttributeString("EANCode", reader.GetString(1))
							writer.WriteAttributeString("Quantity", reader.GetDouble(2).ToString(qtyFormat, CultureInfo.InvariantCulture))
							writer.WriteAttributeString("MRPTotal", reader.GetDouble(3).ToString(amountFormat, CultureInfo.InvariantCulture))
							writer.WriteEndElement()
						End While
					End Sub)
			End Using
		End Function

		''' <summary>
		''' Runs a procedure on its own connection. SQLite has none, so the one procedure the
		''' plug-in asks for, ssp_GetStoreDetails4PrintOut, is answered from the Store table.
		''' Failures come back as a plain error text.
		''' </summary>
		Public Shared Function GetResult4StoredProcedure(ByVal procedureName As String, ByVal storeCode As Integer) As String
			If procedureName <> "ssp_GetStoreDetails4PrintOut" Then Return "Unknown procedure " & procedureName
			Try
				Using dbcon As DbConnection = Helper.GetConnection()
					dbcon.Open()
					Using cmd As DbCommand = dbcon.CreateCommand()
						cmd.CommandText = "SELECT " & String.Join(", ", StoreColumns) & " FROM Store WHERE StoreCode = @StoreCode"
						Helper.AddParameter(cmd, "@StoreCode", storeCode)
						Using reader As DbDataReader = cmd.ExecuteReader()
							If Not reader.Read() Then Return "No store " & storeCode
							Return WriteXml("StoreDetails",
								Sub(writer)
									writer.WriteStartElement("Store")
									For i As Integer = 0 To StoreColumns.Length - 1
										writer.WriteAttributeString(StoreColumns(i), If(reader.IsDBNull(i), "", reader.GetString(i)))
									Next
									writer.WriteEndElement()
								End Sub)
						End Using
					End Using
				End Using
			Catch ex As Exception
				Return ex.Message
			End Try
		End Function

		Private Shared Function TransferCommand(ByVal dbcon As DbConnection, ByVal sql As String, ByVal param As Hashtable, ByVal dateKey As String) As DbCommand
			Dim cmd As DbCommand = dbcon.CreateCommand()
			cmd.CommandText = sql
			Helper.AddParameter(cmd, "@TODate", CDate(param(dateKey)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
			Helper.AddParameter(cmd, "@TONumber", CInt(param("gNumber")))
			Helper.AddParameter(cmd, "@ToStoreCode", CInt(param("SCode")))
			Helper.AddParameter(cmd, "@FromStoreCode", CInt(param("FSCode")))
			Return cmd
		End Function

		Private Shared Function WriteXml(ByVal root As String, ByVal writeContent As Action(Of XmlWriter)) As String
			Dim text As New StringWriter(CultureInfo.InvariantCulture)
			Using writer As XmlWriter = XmlWriter.Create(text, New XmlWriterSettings With {.OmitXmlDeclaration = True})
				writer.WriteStartElement(root)
				writeContent(writer)
				writer.WriteFullEndElement()
			End Using
			Return text.ToString()
		End Function
	End Class
End Namespace
