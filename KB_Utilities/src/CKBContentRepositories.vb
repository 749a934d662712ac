Imports System.Xml

''' <summary>
''' Reads and writes the KB selection file. Each method loads the file afresh and, when it changes
''' something, saves it back, so no state is kept between calls. KB entries are KB elements under
''' KB_Selection_List/KBs, matched by their KB_Name text.
''' </summary>
Public Class CKBContentRepositories


    Public Sub New()
        MyBase.New()
        Try
            ' Failures in Main are shown in a message box and do not stop construction.
            Call Main()

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::New()")
        End Try

    End Sub

    ''' <summary>
    ''' Returns product names in this order: the first Favorites entry, then the first Knowledge
    ''' Builder entry, then the rest ranked. Returns Nothing when the file has no KB_Name at all,
    ''' and also after an error has been shown.
    ''' </summary>
    Public Function GetAvailableProducts() As Collection
        'gets the list of products from the KB_Selection.xml file and returns it in a collection
        'Updated for KB4.0 requirement 11.2
        'Modified the sorting of the ProductList collections so that the CBS and KB Builders will appear at the end of the list.
        Try
            Dim bEnable, bFavorites, bBuilders, bData As Boolean
            Dim colProducts As Collection
            Dim intLoop As Short
            Dim intAttr As Integer
            Dim hParam As Short
            Dim i As Short
            Dim arProducts() As String
            Dim sProdName As String
            Dim iXMLDoc As XmlDocument
            Dim strFilepath As String
            Dim sFavorites As String
            Dim sKBBuilders As String
            Dim sProduct As String
            'Declare XML variables
            Dim xlist As XmlNodeList
            Dim xNode As XmlAttribute

            sFavorites = vbNullString
            sKBBuilders = vbNullString

            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()

            ' A load failure becomes error 1650 carrying the file path, which the outer catch then
            ' reports.
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetAvailableProducts ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            'Start the processing ot the listing of the KB products
            ' Get a list of all the Products
            xlist = iXMLDoc.GetElementsByTagName("KB_Name")

            colProducts = New Collection
            i = 0
            hParam = 0
            bFavorites = False
            bBuilders = False
            bData = False

            ' Add all products to the list control, excluding "KB Builder"
            For intLoop = 0 To xlist.Count - 1
                sProduct = xlist.Item(intLoop).InnerText
                bEnable = False

                For intAttr = 0 To xlist.Item(intLoop).Attributes.Count - 1
                    ' The attribute name match is case-sensitive. An entry without Enable is
                    ' always listed; one with Enable is listed only when its value is exactly
                    ' "Yes".
                    If xlist.Item(intLoop).Attributes(intAttr).Name = "Enable" Then
                        bEnable = True
                        Exit For
                    End If
                Next

                '1.0e Added new code for Favorites and KB_Builders
                'Seperate Favorites and KB_Builders KBs from the collection
                If Not bEnable Then
                    ' Only the first name containing "Favorites", in any case, is held out; a
                    ' later one falls into the ranked list. The same holds for "Knowledge Builder"
                    ' below.
                    If InStr(1, sProduct, "Favorites", CompareMethod.Text) > 0 And bFavorites = False Then
                        sFavorites = xlist.Item(intLoop).InnerText
                        i = i + 1
                        bFavorites = True
                        'Added this next ElseIf statement to break out the KB builders 7/13/99 from the remainder of the KBs.
                    ElseIf InStr(1, sProduct, "Knowledge Builder", CompareMethod.Text) > 0 And bBuilders = False Then
                        sKBBuilders = xlist.Item(intLoop).InnerText
                        i = i + 1
                        bBuilders = True
                    Else
                        ReDim Preserve arProducts(hParam)
                        'get the ranking from the Ranking attribute
                        xNode = xlist.Item(intLoop).Attributes("Rank")
                        ' A missing or empty Rank becomes 500, the same default GetProjectRank
                        ' returns.
                        If xNode Is Nothing Then
                            arProducts(hParam) = "500" & "@kb@" & xlist.Item(intLoop).InnerText
                        ElseIf xNode.Value = vbNullString Then
                            arProducts(hParam) = "500" & "@kb@" & xlist.Item(intLoop).InnerText
                        Else
                            arProducts(hParam) = xNode.Value & "@kb@" & xlist.Item(intLoop).InnerText
                        End If
                        hParam = hParam + 1
                        bData = True
                    End If
                ElseIf bEnable Then
                    ' Case-sensitive: "yes" or "No" both hide the product.
                    If xlist.Item(intLoop).Attributes("Enable").Value = "Yes" Then
                        If InStr(1, sProduct, "Favorites", CompareMethod.Text) > 0 And bFavorites = False Then
                            sFavorites = xlist.Item(intLoop).InnerText
                            i = i + 1
                            bFavorites = True
                        ElseIf InStr(1, sProduct, "Knowledge Builder", CompareMethod.Text) > 0 And bBuilders = False Then
                            sKBBuilders = xlist.Item(intLoop).InnerText
                            i = i + 1
                            bBuilders = True
                        Else
                            ReDim Preserve arProducts(hParam)
                            'get the ranking from the Ranking attribute
                            xNode = xlist.Item(intLoop).Attributes("Rank")
                            If xNode Is Nothing Then
                                arProducts(hParam) = "500" & "@kb@" & xlist.Item(intLoop).InnerText
                            ElseIf xNode.Value = vbNullString Then
                                arProducts(hParam) = "500" & "@kb@" & xlist.Item(intLoop).InnerText
                            Else
                                arProducts(hParam) = xNode.Value & "@kb@" & xlist.Item(intLoop).InnerText
                            End If
                            hParam = hParam + 1
                            bData = True
                        End If
                    End If
                End If
            Next
            'End of updated code for KB 4.0

            'Updated for KB 4.0, chnaged the sorting logic for Products to sort by ranking.
            If intLoop > 0 Then
                If Len(sFavorites) > 0 Then
                    colProducts.Add(sFavorites)
                End If
                If Len(sKBBuilders) > 0 Then
                    colProducts.Add(sKBBuilders)
                End If

                'now add the products , sorted by ranking.
                If bData Then
                    ' The two passes together order by rank, highest first, with ties by name. The
                    ' first pass compares the whole "rank@kb@name" text, so entries with the same
                    ' rank end up alphabetical. The second pass swaps only on a strictly lower
                    ' rank, so it keeps that order within a rank. For example "500@kb@Beta",
                    ' "700@kb@Alpha", "500@kb@Acme" come out as Alpha, Acme, Beta.
                    Call BobbleSort(arProducts, LBound(arProducts), UBound(arProducts))
                    Call RankingBobbleSort(arProducts, LBound(arProducts), UBound(arProducts))
                    For i = LBound(arProducts) To UBound(arProducts)

                        If arProducts(i) <> vbNullString Then
                            ' Strips the rank prefix at the first "@kb@": "700@kb@Alpha" gives
                            ' "Alpha", and a name that itself contains "@kb@" stays whole.
                            sProdName = Mid(arProducts(i), InStr(arProducts(i), "@kb@", CompareMethod.Text) + 4)
                            colProducts.Add(sProdName)
                        End If
                    Next
                End If
                'End of updated code for KB 4.0


                GetAvailableProducts = colProducts
            End If
        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::GetAvailableProducts()")
            GetAvailableProducts = Nothing
        End Try

    End Function

    Public Function GetKBSelectionAddDate(ByVal strProdName As String) As String

        Dim iXMLDoc As XmlDocument
        Dim xNode As XmlNode
        Dim strFilepath As String
        Dim strXpath As String
        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetKBSelectionAddDate ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            strXpath = "KB_Selection_List/KBs/KB/KB_Name" & "[. = '" & strProdName & "']/@AddDate"
            xNode = iXMLDoc.SelectSingleNode(strXpath)
            ' Returns Nothing when the product or its AddDate is missing. The name must match the
            ' KB_Name text exactly, including case.
            If xNode IsNot Nothing Then
                GetKBSelectionAddDate = xNode.Value
            End If

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::GetKBSelectionAddDate()")
            GetKBSelectionAddDate = Nothing
        End Try
    End Function

    Public Function GetKBSelectionData(ByVal XPath As String) As Collection
        Dim iXMLDoc As XmlDocument
        Dim strFilepath As String
        Dim colData As Collection
        Dim xNodeList As XmlNodeList
        Dim i As Short

        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetKBSelectionData ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            colData = New Collection
            xNodeList = iXMLDoc.SelectNodes(XPath)

            For i = 0 To xNodeList.Count - 1
                colData.Add(xNodeList.Item(i).InnerText)
            Next

            ' Returns Nothing, not an empty collection, when the XPath matches nothing;
            ' replaceWithAcro relies on that check.
            If i > 0 Then
                GetKBSelectionData = colData
            End If

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::GetKBSelectionData()")
            GetKBSelectionData = Nothing
        End Try
    End Function

    Public Function GetKBLocationPath(ByVal sProductName As String) As String
        Dim iXMLDoc As XmlDocument
        Dim xNode As XmlNode
        Dim sServerName As String
        Dim strFilepath As String
        Dim strXpath As String
        Dim oFav As CFavorites
        Dim oReg As CRegistry

        Try
            ' if we need the location for the My Favorites product
            ' then add the favorite path as the "kb location".
            If InStr(1, sProductName, "My Favorites", CompareMethod.Text) > 0 Then
                oFav = New CFavorites
                sServerName = oFav.Location

                ' Return the server name
                GetKBLocationPath = Utilities.AppendBackSlash(sServerName)
            Else
                iXMLDoc = New XmlDocument
                'Changed for KB 4.0
                strFilepath = GetKBSelectionFilePath()

                Try
                    iXMLDoc.Load(strFilepath)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetKBLocationPath()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
                End Try

                strXpath = "KB_Selection_List/KBs/KB/KB_Name" & "[. = '" & sProductName & "']"
                xNode = iXMLDoc.SelectSingleNode(strXpath)

                oReg = New CRegistry
                sServerName = oReg.GetKBServer

                ' Len is used as a test here: a nonzero length means a server is set.
                If Len(sServerName) Then
                    sServerName = Utilities.AppendBackSlash(sServerName)
                End If

                If xNode IsNot Nothing Then
                    'Updated for KB 4.0 where we have added KB_Location as the sibling of the KB-Name.
                    Dim sServer As String
                    'build the path to the kb shared network share
                    sServer = xNode.NextSibling.InnerText
                    sServerName = sServerName & sServer


                    ' Return the server name
                    GetKBLocationPath = Utilities.AppendBackSlash(sServerName)
                Else
                    ' A missing product raises 1653, which the catch below turns into a message
                    ' box, so the caller gets no path rather than an error.
                    Err.Raise(vbObjectError + gERRNUM_KB_NOT_FOUND, "CKBContentRepositories::GetKBLocationPath()", sProductName & " KB Doesnot exists ")
                End If
            End If
        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::GetKBLocationPath()")
        End Try

    End Function

    Public Sub UpdateKBSelectionData(ByVal sXPath As String, ByVal sNewData As String, ByVal sProdName As String)
        Dim iXMLDoc As XmlDocument
        Dim xChildNode As XmlNode
        Dim xNodeToUpdate As XmlNode
        Dim strFilepath As String
        Dim iLast_Index As Short
        Dim sChildNodeName As String
        Dim sSearchname As String
        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()

            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::UpdateKBSelectionData ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try



            xNodeToUpdate = iXMLDoc.SelectSingleNode("KB_Selection_List/KBs/KB[KB_Name = '" & sProdName & "']")
            iLast_Index = InStrRev(sXPath, "/")

            ' Only the last step of sXPath is used, as a child element name under the KB found by
            ' sProdName. "KB_Selection_List/KBs/KB/KB_Location" gives "KB_Location". Every direct
            ' child with that name is set.
            sSearchname = Right(sXPath, Len(sXPath) - iLast_Index)

            If xNodeToUpdate IsNot Nothing Then
                For Each xChildNode In xNodeToUpdate.ChildNodes
                    sChildNodeName = xChildNode.Name
                    If sChildNodeName = sSearchname Then
                        xChildNode.InnerText = sNewData
                    End If
                Next
                ' The file is saved whenever the KB is found, even if no child matched the name.
                iXMLDoc.Save(strFilepath)
            End If

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_SET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::UpdateKBSelectionData()")
        End Try

    End Sub

    'Added this function for the KB 4.0 requirements
    'Object : To update the AddDate Attribute with the current date when the KB was last updated.
    'Input  : New date as String, KB Product Name as String
    'Output : No return Value.
    Public Sub UpdateKBSelectionAddDate(ByVal sNewData As String, ByVal sProdName As String)
        Dim iXMLDoc As XmlDocument
        Dim xNodeToUpdate As XmlNode
        Dim xChildNode As XmlNode
        Dim xAttrbute As XmlAttribute
        Dim strFilepath As String
        Dim sChildNodeName As String

        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::UpdateKBSelectionAddDate ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            xNodeToUpdate = iXMLDoc.SelectSingleNode("KB_Selection_List/KBs/KB[KB_Name = '" & sProdName & "']")

            If xNodeToUpdate IsNot Nothing Then
                For Each xChildNode In xNodeToUpdate.ChildNodes
                    For Each xAttrbute In xChildNode.Attributes()
                        sChildNodeName = xAttrbute.Name
                        If sChildNodeName = "AddDate" Then
                            xAttrbute.InnerText = sNewData
                            ' Exit For leaves only the attribute loop, so every child carrying
                            ' AddDate is updated. No AddDate is created where none exists.
                            Exit For
                        End If
                    Next
                Next
                iXMLDoc.Save(strFilepath)
            End If
        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_SET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::UpdateKBSelectionAddDate()")
        End Try

    End Sub

    Public Sub AddKBSelectionData(ByVal sKBName As String, ByVal sKBLocation As String)
        Dim iXMLDoc As XmlDocument
        Dim xElement As XmlElement
        Dim xElement1 As XmlElement
        Dim xChildElement As XmlElement
        Dim strFilepath As String
        Dim xNode As XmlNode
        Dim oWebinfo As cWebInfo
        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()

            'Added this code for KB 4.0
            'Check if file exists , if not then create the file and save it at default location
            oWebinfo = New cWebInfo()
            ' Only this method creates a missing file; the others report error 1650 when it is
            ' absent.
            If Not (oWebinfo.CheckFileExists(strFilepath)) Then
                CreateSelectionFile(strFilepath)
            End If

            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::AddKBSelectionData()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            ' Nothing checks for an existing KB of the same name. A second add creates another
            ' entry, and the lookups by name in this class act on the first one.
            xChildElement = iXMLDoc.CreateElement("KB_Name")
            xChildElement.InnerText = sKBName
            'Added this new attribute ''AddDate for KB 4.0
            xChildElement.SetAttribute("AddDate", CStr(Today))

            xElement = iXMLDoc.CreateElement("KB")
            xElement.AppendChild(xChildElement)

            xElement1 = iXMLDoc.CreateElement("KB_Location")
            xElement1.InnerText = sKBLocation
            xElement.AppendChild(xElement1)

            'Insert the new KB.
            xNode = iXMLDoc.SelectSingleNode("KB_Selection_List/KBs")
            ' If the file has no KBs element, nothing is added but the file is still saved.
            If xNode IsNot Nothing Then
                xNode.AppendChild(xElement)
            End If

            iXMLDoc.Save(strFilepath)
        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_SET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::AddKBSelectionData()")
        End Try
    End Sub

    Public Sub RemoveKBData(ByVal sKBName As String)
        Dim iXMLDoc As XmlDocument
        Dim xNodeToRemove As XmlNode
        Dim xParentNode As XmlNode
        Dim strFilepath As String

        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::RemoveKBData()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            ' Only the first KB with this name is removed, and nothing is saved when none matches.
            xNodeToRemove = iXMLDoc.SelectSingleNode("KB_Selection_List/KBs/KB[KB_Name = '" & sKBName & "']")
            If xNodeToRemove IsNot Nothing Then
                xParentNode = xNodeToRemove.ParentNode
                xParentNode.RemoveChild(xNodeToRemove)
                iXMLDoc.Save(strFilepath)
            End If

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_SET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::RemoveKBData()")
        End Try

    End Sub

    Public Function CreateSelectionFile(ByVal vstrSelecPath As String) As Boolean
        Try
            Dim objWriter As Interop.MSXML2.MXXMLWriter
            Dim objMXHandler As Interop.MSXML2.IVBSAXContentHandler

            Dim objattributes As Interop.MSXML2.SAXAttributes
            Dim FSO As Interop.Scripting.FileSystemObject
            Dim oStream As Interop.Scripting.TextStream

            objWriter = New Interop.MSXML2.MXXMLWriter
            objattributes = New Interop.MSXML2.SAXAttributes
            FSO = New Interop.Scripting.FileSystemObject

            ' Overwrites an existing file, and the False argument writes it as ASCII rather than
            ' Unicode.
            oStream = FSO.CreateTextFile(vstrSelecPath, True, False)

            oStream.WriteLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>")

            objWriter.indent = True
            ' The declaration is written by hand above, so the writer must omit its own or the
            ' file would hold two. The result is the declaration followed by an empty
            ' KB_Selection_List holding an empty KBs element.
            objWriter.omitXMLDeclaration = True
            objMXHandler = objWriter
            objMXHandler.startDocument()
            objMXHandler.startElement("", "", "KB_Selection_List", objattributes)

            objMXHandler.startElement("", "", "KBs", objattributes)
            objMXHandler.endElement("", "", "KBs")

            objMXHandler.endElement("", "", "KB_Selection_List")

            oStream.Write(CStr(objWriter.output))
            oStream.Close()
            ' On failure the message box is shown and the function returns False.
            Return True

        Catch ex As System.Exception
            gstrMsg = Err.Number
            gstrMsg = gstrMsg & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities::CKBContentRepositories-CreateSelectionFile()")

        End Try
    End Function

    'To sort the products
    Private Sub BobbleSort(ByRef rarrswords() As String, ByVal vllBound As Integer, ByVal vlUBound As Integer)
        Dim found As Boolean
        Dim i As Integer
        Dim cmpmethod As Short
        Dim svalue As String
        Try
            found = False
            cmpmethod = CompareMethod.Text
            ' Ascending and case-insensitive on the whole string, with both bounds inclusive.
            ' Passes repeat until one makes no swap.
            While found = False
                found = True
                For i = vllBound To vlUBound - 1
                    If StrComp(rarrswords(i), rarrswords(i + 1), cmpmethod) = 1 Then
                        svalue = rarrswords(i + 1)
                        rarrswords(i + 1) = rarrswords(i)
                        rarrswords(i) = svalue
                        found = False
                    End If
                Next
            End While
        Catch ex As System.Exception
            MsgBox("Error(" & Err.Number & "): " & Err.Description & vbCr & "Function:" & "clsTextToXML::mbobbleSort")
        End Try
    End Sub

    Public Function GetAllKBAcros() As Collection
        'gets the list of acros from the KB_Selection.xml file and returns it in a collection
        Dim iXMLDoc As XmlDocument
        Dim strFilepath As String
        Dim xList As XmlNodeList
        Dim colAcros As Collection
        Dim intLoop As Short
        Try
            iXMLDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetAllKBAcros()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            xList = iXMLDoc.GetElementsByTagName("KB_Acro")
            colAcros = New Collection

            For intLoop = 0 To xList.Count - 1
                colAcros.Add(xList.Item(intLoop).InnerText)
            Next

            ' An empty collection is returned when there is no KB_Acro, unlike GetKBSelectionData,
            ' which returns Nothing. KB_Acro is searched anywhere in the document.
            GetAllKBAcros = colAcros
        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::GetAllKBAcros()")
        End Try
    End Function

    ''' <summary>
    ''' Acronyms need not be unique in the selection file. When several KBs share one, the name of
    ''' the one with the latest add date is returned, and an empty string when none match.
    ''' </summary>
    Public Function GetBookSetNameForAcro(ByVal strKBAcro As String) As String
        'Updated for KB 4.0 requirement, since now the acros will not be unique for the KB_Selection.xml , thus users can have 2 KBs with same acros ( 
        'previously 1 acro was associated with just 1 KB)

        Dim xmlDoc As XmlDocument
        Dim strXPath As String
        Dim xNodeList As XmlNodeList
        Dim strFilepath As String
        Dim i As Short
        Dim dTempDate As DateTime
        Dim dDate As DateTime
        Dim objContent As CContent
        Try
            GetBookSetNameForAcro = vbNullString
            xmlDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                xmlDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetBookSetNameForAcro ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            strXPath = "KB_Selection_List/KBs/KB[KB_Acro = '" & strKBAcro & "']/KB_Name"

            xNodeList = xmlDoc.SelectNodes(strXPath)

            If xNodeList IsNot Nothing Then
                objContent = New CContent
                For i = 0 To xNodeList.Count - 1
                    If i = 0 Then
                        GetBookSetNameForAcro = xNodeList.Item(i).InnerText
                        ' Attributes(0) is taken as the add date. AddKBSelectionData writes
                        ' AddDate as the first attribute of KB_Name, and UpdateProjectRank appends
                        ' Rank after it, so entries made by this class keep that order. An empty
                        ' date counts as 01/01/1900, so any dated entry wins over it.
                        If Len(xNodeList.Item(i).Attributes(0).InnerText) > 0 Then
                            dDate = CDate(objContent.strFormatDate(xNodeList.Item(i).Attributes(0).InnerText))
                        Else
                            dDate = CDate("01/01/1900")
                        End If

                    Else
                        If Len(xNodeList.Item(i).Attributes(0).InnerText) > 0 Then
                            dTempDate = CDate(objContent.strFormatDate(xNodeList.Item(i).Attributes(0).InnerText))
                        Else
                            dTempDate = CDate("01/01/1900")
                        End If
                        If Len(dTempDate) > 0 Then
                            ' Only a strictly later date replaces the current choice, so among
                            ' equal dates the first entry in file order is returned.
                            If dTempDate > dDate Then
                                GetBookSetNameForAcro = xNodeList.Item(i).InnerText
                                dDate = dTempDate
                            End If
                        End If
                    End If
                Next
            Else
                GetBookSetNameForAcro = vbNullString
            End If

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::GetBookSetNameForAcro()")
        End Try
    End Function


    'This function will change the Product name from the TOC.xml to the Acro in the Relationship.
    Public Function replaceWithAcro(ByVal strFullLink As String) As String
        'Variable List
        Dim strPrdName, strAcro As String
        Dim colData As Collection
        Dim strXpath As String
        Try
            ' strFullLink is expected as "ProductName@kb@rest"; without "@kb@" the Left call
            ' fails. Errors here are raised again to the caller instead of being shown.
            strPrdName = Left(strFullLink, InStr(1, strFullLink, "@kb@") - 1)
            strXpath = "KB_Selection_List/KBs/KB[KB_Name='" & strPrdName & "']/KB_Acro"
            colData = GetKBSelectionData(strXpath)
            If colData IsNot Nothing Then
                If Len(Trim(colData.Item(1))) > 0 Then
                    strAcro = colData.Item(1)
                    strPrdName = strPrdName & "@kb@"
                    strAcro = strAcro & "@kb@"
                    ' Replace changes every occurrence of "Name@kb@": "Sales@kb@T1" with acro "SG"
                    ' becomes "SG@kb@T1". A blank acro leaves the link unchanged.
                    strFullLink = Replace(strFullLink, strPrdName, strAcro)
                End If
            End If
            replaceWithAcro = strFullLink
        Catch ex As System.Exception
            Err.Raise(Err.Number, "KB_Utilities - CKBContentRepositories::replaceWithAcro", Err.Description)
        End Try

    End Function
    Public Function GetAcroNameForBookSet(ByVal strBookSetName As String) As String

        'Updated for KB 4.0 requirement, since now the acros will not be unique for the KB_Selection.xml , thus users can have 2 KBs with same acros ( 
        'previously 1 acro was associated with just 1 KB)

        Dim xmlDoc As XmlDocument
        Dim xNode As XmlNode
        Dim strXPath As String
        Dim strFilepath As String

        Try
            GetAcroNameForBookSet = vbNullString
            xmlDoc = New XmlDocument
            'Changed for KB 4.0
            strFilepath = GetKBSelectionFilePath()
            Try
                xmlDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetAcroNameForBookSet ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try
            'End of code changes inKB4.0

            strXPath = "KB_Selection_List/KBs/KB[KB_Name = '" & strBookSetName & "']/KB_Acro"
            xNode = xmlDoc.SelectSingleNode(strXPath)

            If xNode IsNot Nothing Then
                ' Takes the first matching KB only; the result is an empty string when there is
                ' none.
                GetAcroNameForBookSet = xNode.InnerText
            Else
                GetAcroNameForBookSet = vbNullString
            End If

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::GetAcroNameForBookSet()")
        End Try
    End Function

    Public Sub UpdateProjectRank(ByVal sProjectName As String, ByVal sProjectRank As String)
        Dim iXMLDoc As XmlDocument
        Dim xChildNode As XmlNode
        Dim xTitleNode As XmlNode
        Dim bRankAttributeSet As Boolean
        Dim xNewAttribute As XmlAttribute
        Dim strFilepath As String
        Dim sChildNodeName As String
        Try

            iXMLDoc = New XmlDocument

            'get the path to the KB_Selection.xml
            ' Changed for KB 4.0, now the selection file always resides at GetKBSpecialFolderLocation() under the name KB_Selection.xml
            strFilepath = GetKBSelectionFilePath()

            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::UpdateProjectRank ()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            'get the proper project node.
            bRankAttributeSet = False
            xTitleNode = iXMLDoc.SelectSingleNode("KB_Selection_List/KBs/KB[KB_Name = '" & sProjectName & "']")

            If xTitleNode IsNot Nothing Then
                'if the project node is found,
                ' Then for each of its children,
                For Each xChildNode In xTitleNode.ChildNodes
                    'Look for the rank attribute of the node.
                    For Each xNewAttribute In xChildNode.Attributes()
                        sChildNodeName = xNewAttribute.Name
                        If sChildNodeName = "Rank" Then
                            'when the attribute is found update it with the passed value
                            xNewAttribute.InnerText = sProjectRank
                            bRankAttributeSet = True
                            Exit For
                        End If
                    Next
                    ' bRankAttributeSet is not reset per child, so once a Rank is found on an
                    ' earlier child, no new one is added. A new Rank only ever goes on KB_Name,
                    ' which is where GetAvailableProducts reads it.
                    If Not bRankAttributeSet And StrComp(xChildNode.Name, "KB_Name", CompareMethod.Binary) = 0 Then
                        ' otherwise, add it with the value

                        xNewAttribute = iXMLDoc.CreateAttribute("Rank")
                        xNewAttribute.InnerText = sProjectRank
                        xChildNode.Attributes.Append(xNewAttribute)
                    End If
                Next
                'save the results.
                iXMLDoc.Save(strFilepath)
            End If

        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_SET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::UpdateProjectRank()")

        End Try

    End Sub

    Public Function GetProjectRank(ByVal strProjectName As String) As String
        'This function is used to retrieve the the rank for a project referred to in the strProjectName, from the KB selection file.
        Dim iXMLDoc As XmlDocument
        Dim xChildNode As XmlNode
        Dim xTitleNode As XmlNode
        Dim xNewAttribute As XmlAttribute
        Dim strFilepath As String
        Dim strRank As String = ""
        Dim sChildNodeName As String
        'get the path to the KB_Selection.xml
        ' Changed for KB 4.0, now the selection file always resides at GetKBSpecialFolderLocation() under the name KB_Selection.xml
        Try
            iXMLDoc = New XmlDocument
            strFilepath = GetKBSelectionFilePath()
            Try
                iXMLDoc.Load(strFilepath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CKBContentRepositories::GetProjectRank()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFilepath)
            End Try

            'Get the project's node
            xTitleNode = iXMLDoc.SelectSingleNode("KB_Selection_List/KBs/KB[KB_Name = '" & strProjectName & "']")

            If xTitleNode IsNot Nothing Then
                'if the project node is found,
                ' for each of the children of the project node
                For Each xChildNode In xTitleNode.ChildNodes
                    ' get the childnode's attributes.
                    For Each xNewAttribute In xChildNode.Attributes()
                        sChildNodeName = xNewAttribute.Name
                        If sChildNodeName = "Rank" Then
                            ' When the Rank attribute is obtained, 
                            '   get its value, and don't look anymore then.
                            strRank = xNewAttribute.InnerText
                            ' Exit For leaves only the attribute loop, so a Rank on a later child
                            ' of the same KB replaces this value.
                            Exit For
                        End If
                    Next
                Next
            End If
            'when we know the Rank, then return it ,
            ' otherwise set the ranking to the default value
            If StrComp(strRank, "", CompareMethod.Binary) = 0 Then
                ' 500 is the same default rank GetAvailableProducts gives entries without a Rank,
                ' so both orderings agree on unranked products.
                strRank = "500"
            End If
            GetProjectRank = strRank

        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(gERRNUM_GET_KB_SELECTION) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CKBContentRepositories::GetProjectRank()")

        End Try

    End Function

    Public Sub DeleteLinkID(ByVal strLinkID As String)
        'for KB 4.0 Ennum #20

        'Load the KB_Selection.xml and get a list of KBs' name.
        'Load the KB_LinkID for each KB and determine the existence of the strLinkID which is passed.
        'Delete the strLinkID if it exists.
        'This function will execute when a topic is deleted or moved from a KB.

        Dim colProdList As Collection
        Dim objRepositories As CKBContentRepositories
        Dim x As Integer
        Dim y As Integer
        Dim iXMLDoc As XmlDocument
        Dim xNode As XmlNode
        Dim ProdXMLNode As XmlNodeList
        Dim bDelete As Boolean
        Dim regKB As CRegistry
        Dim strKB_LinkID As String
        Try

            'Create the instance of the XMLDocument
            iXMLDoc = New XmlDocument
            regKB = New CRegistry

            'Get a list of KBs.
            objRepositories = New CKBContentRepositories
            ' A new instance is created to list the products, and its constructor calls Main
            ' again.
            colProdList = objRepositories.GetAvailableProducts

            'For each KB, load the KB_LinkID XML Document, then find the occurance of the strLinkId and delete it.
            For x = 1 To colProdList.Count

                'Get the Path to the KB_LinkID for each KB and check its existence. If exists then load the XML Doc
                strKB_LinkID = regKB.GetKBServer & "Docs\" & colProdList(x) & "\KB_LinkID.xml"
                ' Products without a KB_LinkID.xml file are skipped. The same XmlDocument is
                ' reloaded for each product.
                If IO.File.Exists(strKB_LinkID) Then
                    iXMLDoc.Load(strKB_LinkID)

                    'Find the strLinkID (IBD's ID) and delete the node.
                    xNode = iXMLDoc.SelectSingleNode("LINKS/IBD/ID[LinkID='" & strLinkID & "']")
                    If xNode IsNot Nothing Then
                        xNode.ParentNode.RemoveChild(xNode)
                        iXMLDoc.Save(strKB_LinkID)
                    End If


                    'Then get the all the IBS USERs and if matched the ID then delete the Id.
                    xNode = iXMLDoc.SelectSingleNode("LINKS/IBS")
                    ProdXMLNode = iXMLDoc.SelectNodes("LINKS/IBS/USER")
                    bDelete = False
                    For y = 0 To ProdXMLNode.Count - 1
                        ' A USER matches when its first child's text, trimmed, equals strLinkID
                        ' ignoring case. All matching USERs are removed, and the file is saved
                        ' once after the loop.
                        If StrComp(Trim(ProdXMLNode(y).FirstChild.InnerText), strLinkID, CompareMethod.Text) = 0 Then
                            xNode.RemoveChild(ProdXMLNode(y))
                            bDelete = True
                        End If
                    Next

                    If bDelete Then
                        'Save the XML doc if any changes to the document.
                        iXMLDoc.Save(strKB_LinkID)
                    End If

                End If

            Next x

        Catch ex As Exception
            gstrMsg = ex.Message
            MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::DeleteLinkID()")

        End Try


    End Sub

    'This sub only works for a string array.
    'This is to be used when we need to sort the array according to Ranking in the SOrtedProductList()
    Private Sub RankingBobbleSort(ByRef rarrswords() As String, ByVal vllBound As Integer, ByVal vlUBound As Integer)
        Dim found As Boolean
        Dim i As Integer
        Dim svalue As String
        Try
            found = False
            ' Passes repeat until one makes no swap, and both bounds are inclusive.
            While found = False
                found = True
                For i = vllBound To vlUBound - 1
                    ' Sorts descending by the number before the first "@". A swap happens only
                    ' when the left rank is lower, so "300@kb@X", "700@kb@Y" become Y, X, and
                    ' equal ranks never move. A rank that is not a whole number makes CInt fail,
                    ' and the message box below reports it with the array left in the order
                    ' reached so far.
                    If CInt(rarrswords(i).Split("@"c).GetValue(0)) < CInt(rarrswords(i + 1).Split("@"c).GetValue(0)) Then
                        svalue = rarrswords(i + 1)
                        rarrswords(i + 1) = rarrswords(i)
                        rarrswords(i) = svalue
                        found = False
                    End If
                Next
            End While
        Catch ex As System.Exception
            MsgBox("Error(" & Err.Number & "): " & Err.Description & vbCr & "Function:" & "clsTextToXML::RankingBobbleSort", MsgBoxStyle.Critical)
        End Try
    End Sub


    'Added this function in KB4.0 for requirement 11.2 to sort the TOC list of a selected project based on Book Ranking.
    'Object : To sort the array's indexes according to ranking
    'Input  : strProject name , Array of TOC Acronyms
    'Output : String array of TOC acronyms in sorted order
    Public Function GetRankSortedBookAcros(ByVal strProjectName As String, ByVal strBookAcroArray() As String) As String()
        Try
            Dim iXMLDoc As XmlDocument
            Dim xBookNode As XmlNode
            Dim RegKB As CRegistry
            Dim i As Integer
            Dim strFilepath As String
            Dim strBookRank As String
            ' The result has the same length as the input array.
            Dim strRankedArray(strBookAcroArray.Length - 1) As String
            Dim strTempBookAcro As String

            iXMLDoc = New XmlDocument
            RegKB = New CRegistry
            ' Book ranks come from the project's own KB_TOC.xml, not from the selection file. A
            ' load failure goes to the catch, and the function then returns Nothing.
            strFilepath = RegKB.GetKBServer & "Docs\" & strProjectName & "\" & "KB_TOC.xml"

            'Open the project KB_TOC.xml for reading Books ranking
            iXMLDoc.Load(strFilepath)
            'Get Ranking of each book
            For i = 0 To strBookAcroArray.Length - 1
                'Locate the book's rank
                xBookNode = iXMLDoc.SelectSingleNode("KB_Master/KB_Books/Book[Book_Acro ='" & strBookAcroArray(i) & "']/Book_Rank")
                If xBookNode Is Nothing Then
                    'If there is no rank node available set strbookrank = 500
                    strBookRank = "500"
                Else
                    strBookRank = Trim(xBookNode.InnerText)
                End If
                'set the rank in front of @kb@ to book acro and load the array with this value for sorting
                strRankedArray(i) = strBookRank & "@kb@" & strBookAcroArray(i)

            Next

            'Sort the array using Sorting method
            RankingBobbleSort(strRankedArray, LBound(strRankedArray), UBound(strRankedArray))
            ' Only the rank pass ran, so books of equal rank keep their input order. For example A
            ' at 300, B without Book_Rank and C at 700 give C, B, A. i is the write position and
            ' never passes x, so each stripped acro goes into a slot already read.
            i = 0
            'Loop thru the sorted array and load the values in strRankedArray  w/o Rank and @kb@
            For x As Integer = LBound(strRankedArray) To UBound(strRankedArray)
                strTempBookAcro = Mid(strRankedArray(x), InStr(strRankedArray(x), "@kb@", CompareMethod.Text) + 4)
                If strTempBookAcro <> vbNullString Then
                    strRankedArray(i) = strTempBookAcro
                    i = i + 1
                End If

            Next

            'Return the sorted array of acros
            GetRankSortedBookAcros = strRankedArray

        Catch ex As System.Exception
            MsgBox("Error(" & Err.Number & "): " & Err.Description & vbCr & "Function:" & "clsTextToXML::GetRankSortedBookAcros", MsgBoxStyle.Critical)

        End Try
    End Function

    'Added this function in KB4.0 for requirement 11.2 to return the collection of Products sorted by their rank.
    'Object : To sort the available Products based on Products' Title Ranking
    'Input  : No Input
    'Output : Collection of products sorted by ranking
    Public Function GetRankSortedProducts() As Collection
        Dim iCounter As Short
        Dim colSortedProductList, colProductList As Collection
        Dim strProdName As String
        Dim strProductArray() As String
        Try

            iCounter = 0

            colSortedProductList = New Collection
            colProductList = New Collection

            'Get the list of available products
            colProductList = GetAvailableProducts()
            ReDim strProductArray(colProductList.Count - 1)
            'get the ranking of each Product and load it in the strProduct string
            For iCounter = 1 To colProductList.Count
                ' Favorites and Knowledge Builder entries are ranked here like any other product,
                ' so unlike in GetAvailableProducts they are not kept at the front.
                strProductArray(iCounter - 1) = GetProjectRank(colProductList(iCounter)) & "@kb@" & colProductList(iCounter)
            Next
            'Sort the strProduct array, based on its Ranking
            Call BobbleSort(strProductArray, LBound(strProductArray), UBound(strProductArray))
            RankingBobbleSort(strProductArray, LBound(strProductArray), UBound(strProductArray))
            'Loop thru the array and extract product name from each element of the array
            For iCounter = 0 To strProductArray.Length - 1
                strProdName = Mid(strProductArray(iCounter), InStr(strProductArray(iCounter), "@kb@", CompareMethod.Text) + 4)
                'load it into the collection
                colSortedProductList.Add(strProdName)
            Next

            'Return the collection with Products
            GetRankSortedProducts = colSortedProductList

        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "KB Utilities - CKBContentRepositories::GetRankSortedProducts()")
            GetRankSortedProducts = Nothing
        End Try

    End Function


End Class
