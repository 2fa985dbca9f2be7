' Builds a PDF report of a database schema from an XML string and opens the finished file. The
' caller sets the XML, the output path and a footer text through the three properties, then calls
' createpdffile, which reads only those fields. It first checks that a registry subkey can be
' opened and stops with a message if it cannot. It then writes a summary page, one section per
' TABLE, one per VIEW and one per STOREDPROCEDURE, and page-breaks after each. Every error inside
' the Try, including malformed XML or a missing required attribute, is caught and shown in a
' message box.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class pdfgen
    ''' <summary>
    ''' Backing field for scontent: the XML report source, which createpdffile passes to LoadXml. It
    ''' must be well-formed XML with a DATABASE root carrying Name and Report_Created_On attributes,
    ''' or the run fails into the Catch.
    ''' </summary>
    Private scontentval As String
    ''' <summary>
    ''' Output path, used twice: to create the PDF file and then to open it with Process.Start once
    ''' the document is closed.
    ''' </summary>
    Private fileName As String
    ''' <summary>
    ''' Footer text printed at the bottom of every page, followed by the page number.
    ''' </summary>
    Private versioninfo As String

    ''' <summary>
    ''' Must be set before createpdffile runs. An unset (Nothing) value makes LoadXml throw, which
    ''' ends in the error message box.
    ''' </summary>
    Public Property scontent() As String
        Get
            Return Me.scontentval
        End Get
        Set(ByVal Value As String)
            Me.scontentval = Value
        End Set
    End Property
    ''' <summary>
    ''' Target path of the PDF. Because the file is created with FileMode.Create, an existing file
    ''' at this path is overwritten.
    ''' </summary>
    Public Property filenameforPDF() As String
        Get
            Return Me.fileName
        End Get
        Set(ByVal Value As String)
            Me.fileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Footer text. It is read only while the footer is built, so changing it later has no effect
    ''' on a file already written.
    ''' </summary>
    Public Property version() As String
        Get
            Return Me.versioninfo
        End Get
        Set(ByVal Value As String)
            Me.versioninfo = Value
        End Set
    End Property
    ''' <summary>
    ''' Renders the whole report in one pass. The header, summary, tables, views and procedures are
    ''' added to a single iTextSharp Document in that order, and the Document streams them to
    ''' fileName. Each section is numbered with a 1-based counter, and that counter doubles as the
    ''' XPath position used to fetch the section's child elements.
    ''' </summary>
    Public Sub createpdffile()
        ' OpenSubKey returns Nothing when the subkey is missing or cannot be opened. In that case
        ' only the message is shown and no file is created.
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ADOBE")
        Dim node As XmlNode
        Dim nodeList As XmlNodeList
        ' Reused for every element count in the method, so its value only holds between an
        ' assignment and the next test or label.
        Dim cOutput As Integer
        ' Declared outside the Try so the Catch block can reach and close it.
        Dim stream As FileStream = Nothing
        If key Is Nothing Then
            MessageBox.Show("PDF is not installed in this machine, please install and try this option")
        Else
            Try
                Dim doc As New Document()
                ' FileMode.Create makes a new file or truncates an existing one. If the path is
                ' invalid or the file is locked, the exception goes straight to the Catch.
                stream = New FileStream(fileName, FileMode.Create)
                ' Binds the document to the stream, so every doc.Add from here on is written into
                ' the file.
                PdfWriter.GetInstance(doc, stream)
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.LoadXml(scontentval)

                ' SelectSingleNode returns Nothing when the attribute is absent, and the next
                ' line's .Value then throws a NullReferenceException, which is caught below.
                Dim AttributeNode As XmlNode = xmlDoc.SelectSingleNode("/DATABASE/@Name")
                Dim data As String
                ' With Name "Sales" and Report_Created_On "x", the header reads "Report on Sales
                ' created on: x".
                data = "Report on " & AttributeNode.Value
                AttributeNode = xmlDoc.SelectSingleNode("/DATABASE/@Report_Created_On")
                data &= "    created on: " & AttributeNode.Value

                ' The footer uses a 6-point Courier font.
                Dim fnt As Font = FontFactory.GetFont("Courier", 6, Font.NORMAL)
                ' The True argument makes this footer numbered, so the page number is printed
                ' after the version text.
                Dim footer As HeaderFooter = New HeaderFooter(New Phrase(versioninfo, fnt), True)
                doc.Footer = footer
                ' The top border is a line that separates the footer from the page body.
                ' Setting it after assignment still applies, because doc.Footer holds this same
                ' object.
                footer.Border = Rectangle.TOP_BORDER
                footer.BackgroundColor = BaseColor.LightGray

                Dim fnt1 As Font = FontFactory.GetFont("Courier", 6, Font.NORMAL)
                ' False leaves the header unnumbered, so every page shows the same database name
                ' and creation text.
                Dim header As HeaderFooter = New HeaderFooter(New Phrase(data, fnt1), False)
                doc.Header = header
                ' The bottom border draws a line under the header.
                header.Border = Rectangle.BOTTOM_BORDER
                header.BackgroundColor = BaseColor.Gray

                ' The header and footer are assigned before Open so they apply from the first page
                ' onward. Every doc.Add call has to come after this line.
                doc.Open()

                ' Name is read a second time for the body line. It is known to exist here, because
                ' reading it for the header would already have thrown if it were missing.
                AttributeNode = xmlDoc.SelectSingleNode("/DATABASE/@Name")
                data = "Database Name : " & AttributeNode.Value
                doc.Add(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                ' Server_Name is optional. When it is absent, the summary simply has no server
                ' line.
                If Not xmlDoc.SelectSingleNode("/DATABASE/@Server_Name") Is Nothing Then

                    AttributeNode = xmlDoc.SelectSingleNode("/DATABASE/@Server_Name")
                    data = "Server Name : " & AttributeNode.Value
                    doc.Add(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                End If
                ' "//TABLE" counts TABLE elements at any depth, not only those directly under
                ' DATABASE.
                nodeList = xmlDoc.SelectNodes("//TABLE")
                cOutput = nodeList.Count
                data = "Total Number of Tables : " & cOutput
                doc.Add(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                nodeList = xmlDoc.SelectNodes("//VIEW")
                cOutput = nodeList.Count
                data = "Total Number of Views : " & cOutput
                doc.Add(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                nodeList = xmlDoc.SelectNodes("//STOREDPROCEDURE")
                cOutput = nodeList.Count
                data = "Total Number of Stored Procedures : " & cOutput
                ' The two line feeds leave blank space after the summary block, before the page
                ' break that follows.
                doc.Add(New Paragraph(data & vbLf & vbLf, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))

                nodeList = xmlDoc.SelectNodes("//TABLE")
                ' Starts the table section on a fresh page. The summary stays alone on the first
                ' page.
                doc.NewPage()
                cOutput = nodeList.Count
                ' As with views and stored procedures, the heading appears whenever there is a table.
                If cOutput > 0 Then
                    doc.Add(New Paragraph("Tables" & vbLf, FontFactory.GetFont("Helvetica", 12, Font.NORMAL)))
                End If
                ' A 1-based position counter. It is used in the "TABLE[n]" XPath below, so each
                ' TABLE's child elements are found by position.
                Dim tableloop As Integer = 0
                For Each node In nodeList
                    Dim nodeListm As XmlNodeList
                    Dim table As Table
                    Dim nodeInside As XmlNode

                    tableloop = tableloop + 1

                    ' GetNamedItem returns Nothing when the attribute is absent, so a TABLE
                    ' without Name or Created_On throws here and ends the run in the Catch.
                    data = node.Attributes.GetNamedItem("Name").Value
                    ' Phrase does not start a new line, so this and the next Phrase join into one
                    ' line, for example "2 . Orders , Created on :x".
                    doc.Add(New Phrase(CStr(tableloop) + " . " + data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    data = node.Attributes.GetNamedItem("Created_On").Value
                    doc.Add(New Phrase(" , Created on :" + data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    ' Without a leading slash the path is evaluated from the document node, so it
                    ' selects the same elements as "/DATABASE/...".
                    nodeListm = xmlDoc.SelectNodes("DATABASE/TABLE[" & tableloop & "]/COLUMN")
                    ' The row argument is one less than the number of COLUMN elements: for 4
                    ' columns it is 3.
                    table = New Table(9, nodeListm.Count - 1)
                    ' The width is a percentage of the available page width.
                    table.Width = 90
                    table.Cellpadding = 1
                    table.Cellspacing = 1
                    ' The table's outer border is limited to the top edge, and that edge has zero
                    ' width, so the table draws no frame of its own.
                    table.Border = Rectangle.TOP_BORDER
                    table.BorderWidthTop = 0

                    table.Alignment = Element.ALIGN_LEFT
                    Dim w() As Single
                    ' These are relative widths, one per column, matching the 9 passed to the
                    ' constructor. They sum to 90, so "Column Name" gets 15/90, about a sixth of
                    ' the table width, and "DPrecision" gets 5/90.
                    w = {15, 10, 10, 10, 10, 10, 5, 10, 10}
                    table.Widths = w
                    ' Nine header cells fill the first row. Cells are placed left to right and
                    ' wrap after nine, so every later row must also add exactly nine.
                    table.AddCell(New Phrase("Column Name", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Primary Key", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Ordinal Position", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Default Value", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Null Allowed", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Data Type", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("DPrecision", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Check Clause", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    table.AddCell(New Phrase("Description", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))

                    ' Each COLUMN adds exactly nine cells, one from every If/Else pair. A missing
                    ' attribute becomes an empty cell instead of shifting the later values into
                    ' the wrong columns.
                    For Each nodeInside In nodeListm
                        If Not nodeInside.Attributes.GetNamedItem("Column_Name") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Column_Name").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Primary_Key") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Primary_Key").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Ordinal_Position") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Ordinal_Position").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Default_Value") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Default_Value").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Null_Allowed") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Null_Allowed").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Data_Type") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Data_Type").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        ' The Precision attribute fills the column headed "DPrecision".
                        If Not nodeInside.Attributes.GetNamedItem("Precision") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Precision").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Check_Clause") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Check_Clause").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                        If Not nodeInside.Attributes.GetNamedItem("Description") Is Nothing Then
                            data = nodeInside.Attributes.GetNamedItem("Description").Value
                            table.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 6, Font.NORMAL)))
                        Else
                            table.AddCell("")
                        End If
                    Next

                    ' The table goes into the document only after all of its rows are filled.
                    doc.Add(table)

                    Dim table3 As Table
                    Dim nodeListm3 As XmlNodeList
                    Dim nodeInside3 As XmlNode
                    ' Fetches the indexes of the TABLE at the same position. This lines up with
                    ' the "//TABLE" list only while every TABLE is a direct child of DATABASE.
                    nodeListm3 = xmlDoc.SelectNodes("DATABASE/TABLE[" & tableloop & "]/INDEX")
                    If nodeListm3.Count > 0 Then
                        doc.Add(New Paragraph("Indexes" & vbLf, FontFactory.GetFont("Helvetica", 12, Font.NORMAL)))
                    End If
                    Dim tableloop3 As Integer = 0
                    ' Each index yields a bold label, a two-column table of its attributes, and a
                    ' table of its columns, in that order.
                    For Each nodeInside3 In nodeListm3
                        Dim table4 As Table
                        Dim nodeListm4 As XmlNodeList
                        Dim nodeInside4 As XmlNode
                        tableloop3 = tableloop3 + 1
                        data = nodeInside3.Attributes.GetNamedItem("Name").Value
                        ' Name is required here; its absence throws. For the first index named IX1
                        ' the label reads " 1 .IX1".
                        doc.Add(New Phrase(" " & tableloop3 & " ." + data, FontFactory.GetFont("Helvetica", 8, Font.BOLD)))

                        ' The table has two columns, a label and a value, so cells pair up two per
                        ' row whatever row count is passed here.
                        table3 = New Table(2, nodeListm3.Count - 1)
                        table3.Padding = 1
                        table3.Spacing = 1
                        table3.Width = 40
                        table3.Border = Rectangle.TOP_BORDER
                        table3.BorderWidthTop = 0
                        table3.Alignment = Element.ALIGN_LEFT
                        Dim w3() As Single = {10, 10}
                        table3.Widths = w3


                        ' A label/value pair is added only when the attribute exists, so the row
                        ' count varies. An index with Name, Unique and Primary_Key gets three
                        ' rows.
                        If Not nodeInside3.Attributes.GetNamedItem("Name") Is Nothing Then
                            table3.AddCell(New Phrase("Name", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Name").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        If Not nodeInside3.Attributes.GetNamedItem("Table_Name") Is Nothing Then
                            table3.AddCell(New Phrase("Table Name", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Table_Name").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        If Not nodeInside3.Attributes.GetNamedItem("Index_Type") Is Nothing Then
                            table3.AddCell(New Phrase("Index Type", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Index_Type").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        If Not nodeInside3.Attributes.GetNamedItem("Unique") Is Nothing Then
                            table3.AddCell(New Phrase("Unique", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Unique").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        If Not nodeInside3.Attributes.GetNamedItem("Index_FillFactor") Is Nothing Then
                            table3.AddCell(New Phrase("Index FillFactor", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Index_FillFactor").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        If Not nodeInside3.Attributes.GetNamedItem("Primary_Key") Is Nothing Then
                            table3.AddCell(New Phrase("Primary Key", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Primary_Key").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        If Not nodeInside3.Attributes.GetNamedItem("Ignore_Duplicate_Row") Is Nothing Then
                            table3.AddCell(New Phrase("Ignore Duplicate Row", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside3.Attributes.GetNamedItem("Ignore_Duplicate_Row").Value
                            table3.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        doc.Add(table3)
                        ' The nested positions pick the columns of index tableloop3 within table
                        ' tableloop.
                        nodeListm4 = xmlDoc.SelectNodes("DATABASE/TABLE[" & tableloop & "]/INDEX[" & tableloop3 & "]/COLUMN")
                        ' The table is created before the count test, so it exists and is added to
                        ' the document even when the index has no columns.
                        table4 = New Table(2, nodeListm4.Count - 1)
                        ' With no index columns, the heading and header row are skipped, but the
                        ' empty table is still added.
                        If nodeListm4.Count > 0 Then
                            doc.Add(New Paragraph("Columns" & vbLf, FontFactory.GetFont("Helvetica", 8, Font.BOLD)))
                            table4.AddCell(New Phrase("Column Name", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            table4.AddCell(New Phrase("Sort Order", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        End If
                        ' The layout properties are set on every pass, but only the values already
                        ' on the table at doc.Add matter. With no COLUMN elements, the table keeps
                        ' its defaults.
                        For Each nodeInside4 In nodeListm4
                            table4.Padding = 1
                            table4.Spacing = 1
                            table4.Width = 40
                            table4.Border = Rectangle.TOP_BORDER
                            table4.BorderWidthTop = 0
                            table4.Alignment = Element.ALIGN_LEFT
                            ' Unlike the other sections, there is no Nothing check here, so an
                            ' index COLUMN without Column_Name or Sort_Order throws and ends the
                            ' run.
                            data = nodeInside4.Attributes.GetNamedItem("Column_Name").Value
                            table4.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                            data = nodeInside4.Attributes.GetNamedItem("Sort_Order").Value
                            table4.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Next
                        doc.Add(table4)
                    Next

                    Dim table2 As Table
                    Dim nodeList2 As XmlNodeList
                    Dim nodeInside2 As XmlNode
                    ' Fetches the foreign keys of the current table, by the same position rule as
                    ' the indexes.
                    nodeList2 = xmlDoc.SelectNodes("DATABASE/TABLE[" & tableloop & "]/FOREIGNKEY")

                    ' Seven columns. The header labels below run in the same order as the per-key
                    ' cells, with "Primary Key Column" last.
                    table2 = New Table(7, nodeList2.Count - 1)
                    table2.Width = 60
                    table2.Border = Rectangle.TOP_BORDER
                    table2.BorderWidthTop = 0
                    table2.Cellpadding = 1
                    table2.Cellspacing = 1
                    table2.Alignment = Element.ALIGN_LEFT
                    ' The heading and header row appear only when the table has at least one
                    ' foreign key. The empty table object is added either way.
                    If nodeList2.Count > 0 Then
                        doc.Add(New Paragraph("Foreign Keys", FontFactory.GetFont("Helvetica", 7, Font.BOLD)))
                        table2.Padding = 1
                        table2.Spacing = 1
                        table2.AddCell(New Phrase("Name", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table2.AddCell(New Phrase("Primary Key Table", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table2.AddCell(New Phrase("Foreign Key Table", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table2.AddCell(New Phrase("Foreign Key Column", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table2.AddCell(New Phrase("Update Rule", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table2.AddCell(New Phrase("Delete Rule", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table2.AddCell(New Phrase("Primary Key Column", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                    End If
                    ' Each foreign key adds exactly seven cells, with empty cells for missing
                    ' attributes, so the values stay under their headings.
                    For Each nodeInside2 In nodeList2
                        If Not nodeInside2.Attributes.GetNamedItem("Name") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Name").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                        If Not nodeInside2.Attributes.GetNamedItem("Primary_Key_Table") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Primary_Key_Table").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                        If Not nodeInside2.Attributes.GetNamedItem("Foreign_Key_Table") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Foreign_Key_Table").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                        If Not nodeInside2.Attributes.GetNamedItem("Foreign_Key_Column") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Foreign_Key_Column").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                        If Not nodeInside2.Attributes.GetNamedItem("Update_Rule") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Update_Rule").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                        If Not nodeInside2.Attributes.GetNamedItem("Delete_Rule") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Delete_Rule").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                        If Not nodeInside2.Attributes.GetNamedItem("Primary_Key_Column") Is Nothing Then
                            data = nodeInside2.Attributes.GetNamedItem("Primary_Key_Column").Value
                            table2.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table2.AddCell("")
                        End If
                    Next
                    doc.Add(table2)

                    Dim table5 As Table
                    Dim nodeList5 As XmlNodeList
                    Dim nodeInside5 As XmlNode
                    ' Fetches the privileges of the current table. It uses the same position-based
                    ' path as the sections above.
                    nodeList5 = xmlDoc.SelectNodes("DATABASE/TABLE[" & tableloop & "]/PRIVILEGE ")

                    ' Width, border and alignment are set only inside the If below, so an empty
                    ' privilege table keeps the defaults.
                    table5 = New Table(3, nodeList5.Count - 1)
                    If nodeList5.Count > 0 Then
                        doc.Add(New Paragraph("Privileges", FontFactory.GetFont("Helvetica", 7, Font.BOLD)))
                        table5.Padding = 1
                        table5.Spacing = 1
                        table5.Width = 60
                        table5.Border = Rectangle.TOP_BORDER
                        table5.BorderWidthTop = 0
                        table5.Alignment = Element.ALIGN_LEFT
                        table5.AddCell(New Phrase("Grantee", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table5.AddCell(New Phrase("Privilege", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        table5.AddCell(New Phrase("Grantable", FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                    End If
                    ' Three cells per privilege (grantee, privilege and grantable), with blanks
                    ' for missing attributes.
                    For Each nodeInside5 In nodeList5
                        If Not nodeInside5.Attributes.GetNamedItem("Grantee") Is Nothing Then
                            data = nodeInside5.Attributes.GetNamedItem("Grantee").Value
                            table5.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table5.AddCell("")
                        End If
                        If Not nodeInside5.Attributes.GetNamedItem("Privilege") Is Nothing Then
                            data = nodeInside5.Attributes.GetNamedItem("Privilege").Value
                            table5.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table5.AddCell("")
                        End If
                        If Not nodeInside5.Attributes.GetNamedItem("Grantable") Is Nothing Then
                            data = nodeInside5.Attributes.GetNamedItem("Grantable").Value
                            table5.AddCell(New Phrase(data, FontFactory.GetFont("Helvetica", 7, Font.NORMAL)))
                        Else
                            table5.AddCell("")
                        End If
                    Next
                    doc.Add(table5)


                    ' Ends each table's section with a page break, so the next table, or the views
                    ' heading, starts on a new page.
                    doc.NewPage()
                Next

                Dim nodeListView As XmlNodeList
                ' Views are counted anywhere in the document, but their scripts and columns are
                ' fetched by position under DATABASE. The two match only when every VIEW is a
                ' direct child of DATABASE.
                nodeListView = xmlDoc.SelectNodes("//VIEW")
                Dim nodeView As XmlNode
                Dim viewloopcount As Integer = 0
                cOutput = nodeListView.Count
                If cOutput > 0 Then
                    doc.Add(New Paragraph("VIEWS", FontFactory.GetFont("Helvetica", 12, Font.NORMAL)))
                End If
                For Each nodeView In nodeListView
                    viewloopcount = viewloopcount + 1
                    ' A VIEW without Name throws here. Its label reads like "1. ViewName" and sits
                    ' on its own line, because it is a Paragraph.
                    data = nodeView.Attributes.GetNamedItem("Name").Value
                    doc.Add(New Paragraph(viewloopcount & ". " & data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    Dim NodeListSQLscript As XmlNodeList
                    Dim SQLscriptnode As XmlNode

                    ' Uses the 1-based viewloopcount as the XPath position, so the first view
                    ' reads from "DATABASE/VIEW[1]/SQLSCRIPT".
                    NodeListSQLscript = xmlDoc.SelectNodes("DATABASE/VIEW[" & viewloopcount & "]/SQLSCRIPT")

                    For Each SQLscriptnode In NodeListSQLscript
                        ' InnerText joins the text of the node and all its descendants, so each
                        ' script becomes a single paragraph.
                        data = SQLscriptnode.InnerText
                        doc.Add(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    Next
                    Dim table6 As Table
                    Dim nodeList6 As XmlNodeList
                    Dim nodeInside6 As XmlNode
                    ' The view's COLUMN elements are listed under the heading "Dependencies", as
                    ' table/column pairs.
                    nodeList6 = xmlDoc.SelectNodes("DATABASE/VIEW[" & viewloopcount & "]/COLUMN ")

                    table6 = New Table(2, nodeList6.Count - 1)

                    If nodeList6.Count > 0 Then
                        doc.Add(New Paragraph("Dependencies", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table6.Padding = 1
                        table6.Spacing = 1
                        table6.Alignment = Element.ALIGN_LEFT
                        table6.Border = Rectangle.TOP_BORDER
                        table6.BorderWidthTop = 0
                        table6.Width = 40
                        ' Cells here take Paragraph objects. Each cell still holds one value, two
                        ' per row.
                        table6.AddCell(New Paragraph("Table Name", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table6.AddCell(New Paragraph("Column Name", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    End If
                    ' Each COLUMN adds exactly two cells, with blanks for missing attributes, so
                    ' the pairs never shift.
                    For Each nodeInside6 In nodeList6
                        If Not nodeInside6.Attributes.GetNamedItem("Table_Name") Is Nothing Then
                            data = nodeInside6.Attributes.GetNamedItem("Table_Name").Value
                            table6.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table6.AddCell("")
                        End If

                        If Not nodeInside6.Attributes.GetNamedItem("Column_Name") Is Nothing Then
                            data = nodeInside6.Attributes.GetNamedItem("Column_Name").Value
                            table6.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table6.AddCell("")
                        End If
                    Next
                    doc.Add(table6)

                    ' Each view ends with a page break, so the stored procedure heading starts on
                    ' a new page.
                    doc.NewPage()
                Next
                Dim nodeListSP As XmlNodeList
                ' Stored procedures follow the same pattern as views: a numbered name, the script
                ' text, then a dependency table.
                nodeListSP = xmlDoc.SelectNodes("//STOREDPROCEDURE")
                Dim nodeSP As XmlNode
                Dim SPloopcount As Integer = 0
                cOutput = nodeListSP.Count
                If cOutput > 0 Then
                    doc.Add(New Paragraph("Stored Procedures", FontFactory.GetFont("Helvetica", 12, Font.NORMAL)))
                End If
                For Each nodeSP In nodeListSP
                    SPloopcount = SPloopcount + 1
                    data = nodeSP.Attributes.GetNamedItem("Name").Value
                    ' Procedure names use 10-point text, larger than the 8-point view names.
                    doc.Add(New Paragraph(SPloopcount & ". " & data, FontFactory.GetFont("Helvetica", 10, Font.NORMAL)))
                    Dim NodeListSQLscript As XmlNodeList
                    Dim SQLscriptnode As XmlNode

                    ' The SPloopcount position ties the script lookup to the procedure currently
                    ' being written.
                    NodeListSQLscript = xmlDoc.SelectNodes("DATABASE/STOREDPROCEDURE[" & SPloopcount & "]/SQLSCRIPT")
                    For Each SQLscriptnode In NodeListSQLscript
                        data = SQLscriptnode.InnerText
                        doc.Add(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    Next
                    Dim table7 As Table
                    Dim nodeList7 As XmlNodeList
                    Dim nodeInside7 As XmlNode
                    nodeList7 = xmlDoc.SelectNodes("DATABASE/STOREDPROCEDURE[" & SPloopcount & "]/COLUMN ")

                    ' Five columns, filled in the order Name, Type, Updated, Selected, Column,
                    ' matching the header row.
                    table7 = New Table(5, nodeList7.Count - 1)
                    If nodeList7.Count > 0 Then
                        doc.Add(New Paragraph("Dependencies", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table7.Padding = 1
                        table7.Spacing = 1
                        table7.Alignment = Element.ALIGN_LEFT
                        table7.Border = Rectangle.TOP_BORDER
                        table7.BorderWidthTop = 0
                        table7.Width = 80
                        table7.AddCell(New Paragraph("Name", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table7.AddCell(New Paragraph("Type", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table7.AddCell(New Paragraph("Updated", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table7.AddCell(New Paragraph("Selected", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        table7.AddCell(New Paragraph("Column", FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                    End If
                    ' Each COLUMN adds exactly five cells, blank where an attribute is missing, so
                    ' each row stays aligned with the header.
                    For Each nodeInside7 In nodeList7
                        If Not nodeInside7.Attributes.GetNamedItem("Name") Is Nothing Then
                            data = nodeInside7.Attributes.GetNamedItem("Name").Value
                            table7.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table7.AddCell("")
                        End If

                        If Not nodeInside7.Attributes.GetNamedItem("Type") Is Nothing Then
                            data = nodeInside7.Attributes.GetNamedItem("Type").Value
                            table7.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table7.AddCell("")
                        End If

                        If Not nodeInside7.Attributes.GetNamedItem("Updated") Is Nothing Then
                            data = nodeInside7.Attributes.GetNamedItem("Updated").Value
                            table7.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table7.AddCell("")
                        End If

                        If Not nodeInside7.Attributes.GetNamedItem("Selected") Is Nothing Then
                            data = nodeInside7.Attributes.GetNamedItem("Selected").Value
                            table7.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table7.AddCell("")
                        End If

                        If Not nodeInside7.Attributes.GetNamedItem("Column") Is Nothing Then
                            data = nodeInside7.Attributes.GetNamedItem("Column").Value
                            table7.AddCell(New Paragraph(data, FontFactory.GetFont("Helvetica", 8, Font.NORMAL)))
                        Else
                            table7.AddCell("")
                        End If
                    Next
                    doc.Add(table7)

                    ' Each procedure ends with a page break, so every procedure starts on its own
                    ' page.
                    doc.NewPage()
                Next
                ' Close finishes the PDF through the attached writer. The file must be complete
                ' before the next line opens it, and no content can be added after this point.
                doc.Close()
                ' Opens the finished file with the application the system associates with its
                ' extension. A failure here is also reported through the Catch.
                System.Diagnostics.Process.Start(fileName)

            Catch ex As Exception
                ' Shows the full exception text, including the stack trace. Any failure, even when
                ' opening the finished file, ends up here. The stream is closed first, so that a
                ' failed run leaves no file locked.
                If Not stream Is Nothing Then stream.Close()
                ' The message box shows ex.ToString. No file cleanup follows, so a partly written
                ' PDF can remain at fileName.
                MessageBox.Show(ex.ToString)
            End Try
        End If

    End Sub
End Class
