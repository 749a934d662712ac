Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Public Class CFavOCXPromoteNode
	Sub New()

		' A failure in Main is only reported; the object is still created.
		Try

			' Creates an instance of the Utilities object
			Call Main()

		Catch excep As Exception

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXPromoteNodes::New()")

		End Try

	End Sub

	'***
	'Purpose: Promote the KB node
	'Inputs:  sLocation --> Location of the element
	'Output:  bool --> True (Node was promoted successfully),
	'                  False (Node could not be promoted)
	'***
	Public Function PromoteKBNode(ByVal sLocation As String) As Boolean

		Dim sTOCFile As String
		Dim sBookFile As String
		Dim objKBTOCDocument As XmlDocument
		Dim objBookDocument As XmlDocument
		Dim objBookHNode As XmlNode
		Dim bCanPromote As Boolean
		Dim bPromoted As Boolean
		Dim sParentNode As String
		Dim sHName As String
		Dim aFinalArr() As String
		Dim sTemp As String
		Dim iCount As Short
		Dim sFavoritesLoc As String

		Try

			'Initalise the variable 
			bPromoted = False
			bCanPromote = False

			'Get the location path
			sBookFile = GetLocation(sLocation, sParentNode, sHName)

			'Replace the location as per our data repository
			sTemp = sLocation.Replace("@kb@", "/")

			'Convert the string to array
			aFinalArr = sTemp.Split("/"c)

			' UBound gives the depth of the selection. "BK@kb@Intro" becomes "BK/Intro" and splits
			' into two parts, so iCount is 1, a first-level heading. Split always yields at least
			' one element, so iCount is never negative.
			iCount = UBound(aFinalArr)

			' Zero means the location names a whole book, which has no higher level.
			If iCount = 0 Then

				'Initialise the variable
				bPromoted = False

				'Message
				gstrMsg = "Selected node cannot be promoted"
				MsgBox(gstrMsg, MsgBoxStyle.Information, "KB Utilities - CFavOCXPromoteNode::PromoteKBNode()")

				'Quit the function
				Exit Function

			End If

			Dim objFavorites As New CFavorites

			sFavoritesLoc = objFavorites.Location()

			'Set the file path
			sTOCFile = sFavoritesLoc & "KB_TOC.xml"

			'Instantiate the xml document object
			objKBTOCDocument = New XmlDocument

			' A load failure is re-raised as vbObjectError + 1650 with the file path. The outer
			' handler then reports that number instead of the parser's error.
			Try
				'Load the document
				objKBTOCDocument.Load(sTOCFile)
			Catch excep As Exception

				' Raise error to the caller
				Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sTOCFile)


			End Try

			'Check if node has child
			'Set the xpath
			sParentNode = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(sHName) & "]/Heading"

			'Instantiate the xml document
			objBookDocument = New XmlDocument

			Try
				'Load the document
				objBookDocument.Load(sBookFile)
			Catch excep As Exception

				' Raise error to the caller
				Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXPromoteNode::PromoteKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFile)


			End Try

			'Get the node
			objBookHNode = objBookDocument.SelectSingleNode(sParentNode)

			' The heading keeps its sub-headings in the new book only when it has at least one
			' child Heading. Otherwise the new book points at the heading's own file.
			If Not objBookHNode Is Nothing Then
				bCanPromote = True
			Else

				bCanPromote = False

			End If

			If iCount = 1 Then

				'Promote the H1 node
				bPromoted = PromoteH1Node(sHName, sBookFile, objKBTOCDocument, bCanPromote)

				' PromoteH1Node has already saved this document to the same path. This call writes
				' it again whatever that call returned.
				objKBTOCDocument.Save(sTOCFile)

			ElseIf iCount > 1 Then

				' Deeper headings stay in their book file. PromoteOtherNode reloads that file
				' itself, so the documents loaded above are not used on this path.
				bPromoted = PromoteOtherNode(sLocation)

			End If

		Catch excep As Exception

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = GetResString(gMSG_PROMOTE_NODE) & " " & CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXPromoteNode::PromoteKBNode()")

			' Any failure, including a re-raised load error, ends in a message box and a False
			' result.
			bPromoted = False

		End Try

		Return bPromoted

	End Function

	'***
	'Purpose: Promote the any other node
	'Inputs:  sLocation --> Location of the element
	'Output:  bool --> True (Node was promoted successfully),
	'                  False (Node could not be promoted)
	'***
	Public Function PromoteOtherNode(ByVal sLocation As String) As Boolean

		Dim sHName As String
		Dim sBookFile As String
		Dim sParentNode As String
		Dim objBookDocument As XmlDocument
		Dim objBookNodeList As XmlNodeList
		Dim objNode As XmlNode
		Dim objTempNode As XmlNode
		Dim objParentNode As XmlNode
		Dim iLooper As Short
		Dim bPromoted As Boolean

		Try

			'Initialise the variable
			bPromoted = False

			'Get the location
			sBookFile = GetLocation(sLocation, sParentNode, sHName)

			'Instantiate the xml document object
			objBookDocument = New XmlDocument

			Try
				'Load the document
				objBookDocument.Load(sBookFile)
			Catch excep As Exception

				' Raise error to the caller
				Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXPromoteNode::PromoteOtherNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFile)

			End Try

			'Get the list of nodes
			objBookNodeList = objBookDocument.SelectNodes(sParentNode)

			If objBookNodeList.Count > 0 Then

				' The counter is a Short, so a list of more than 32768 nodes overflows CShort and
				' the handler reports it.
				For iLooper = 0 To CShort(objBookNodeList.Count - 1)

					'Get the node
					objNode = objBookNodeList.Item(iLooper)


					' The first child is taken as the heading's name node.
					If Not objNode.FirstChild Is Nothing Then 'Status node

						'Check if the text of node is same as the selected node
						If objNode.FirstChild.InnerText = sHName Then

							' The heading leaves its parent and is appended to the grandparent. It
							' therefore lands after the former parent and all of that parent's
							' later siblings.
							objParentNode = objNode.ParentNode

							'Delete the node
							objParentNode.RemoveChild(objNode)

							'Add the node at the end
							objParentNode.ParentNode.AppendChild(objNode)

							Exit For

						End If

					End If

				Next

				' No listed heading carries the selected name, so nothing is promoted.
				If objNode.FirstChild Is Nothing OrElse objNode.FirstChild.InnerText <> sHName Then Exit Try

				' The first attribute holds the level. An H2 becomes H1 and its direct Heading
				' children become H2; an H3 only changes its own level.
				If objNode.Attributes.Item(0).InnerText = "H2" Then

					'Promote the node
					objNode.Attributes.Item(0).InnerText = "H1"

					'Loop through each child and promote its sub heading
					For Each objTempNode In objNode.ChildNodes

						'Rename the child headings to H2
						If Not objTempNode Is Nothing Then

							'Check for heading node
							If objTempNode.Name = "Heading" Then

								'Promote the node
								objTempNode.Attributes.Item(0).InnerText = "H2"
							End If
						End If

					Next

				ElseIf objNode.Attributes.Item(0).InnerText = "H3" Then

					'Promote the node
					objNode.Attributes.Item(0).InnerText = "H2"

				End If

				'Save the changes in the document
				objBookDocument.Save(sBookFile)

				'Set the flag
				bPromoted = True

			End If

		Catch excep As Exception

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = GetResString(gMSG_PROMOTE_NODE) & " " & CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXPromoteNode::PromoteOtherNode()")

		End Try

		' The result stays False when no node matches the path or an error is reported.
		Return bPromoted

	End Function

	'***
	'Purpose: Function to promote KB node
	'Inputs:  string -->  HName
	'         string -->  location
	'         reference to xmldoc object
	'Output:  bool --> True (Node was promoted successfully),
	'                  False (Node could not be promoted)
	'***
	Public Function PromoteH1Node(ByVal sHName As String, ByVal sBookFilePath As String, _
								  ByRef robjKBTOCDocument As XmlDocument, Optional ByVal bPromoteWithChild As Boolean = True) _
								  As Boolean

		' These six slots are shared by two calls with different layouts; see the assignments
		' below.
		Dim arrShr(5) As String
		Dim bHasChild As Boolean
		Dim objDOMDocument As XmlDocument
		Dim objHNode As XmlNode
		Dim objSubHNode As XmlNode
		Dim objChildHNode As XmlNode
		Dim objFavorites As CFavorites
		Dim objFSO As Interop.Scripting.FileSystemObject

		Dim objBookFileNode As XmlNode
		Dim objBookDOMDoc As XmlDocument
		Dim objBookFileElement As XmlElement
		Dim objBookFileDataNode As XmlNode
		Dim objBookInnerDataNode As XmlNode
		Dim sBookACFile As String
		Dim sBookACFilePath As String
		Dim sBookFileType As String = Nothing
		Dim sBookFilePath2 As String
		Dim sFavoritesLoc As String
		Dim sTOCFilePath As String
		Dim sNewBookAcro As String
		Dim objInnerBookFileNode As XmlNode
		Dim objParentNode As XmlNode
		Dim objImpNode As XmlNode
		Dim sTemp As String

		Try

			'Initialise the variable
			sBookFilePath2 = Nothing

			'Instantiate the xml document object
			objDOMDocument = New XmlDocument
			Try
				'Load the document
				objDOMDocument.Load(sBookFilePath)
			Catch excep As Exception

				' Raise error to the caller
				Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFilePath)

			End Try

			sTemp = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(sHName) & "]"
			objHNode = objDOMDocument.SelectSingleNode(sTemp)

			If Not objHNode Is Nothing Then

				objBookFileNode = objHNode.SelectSingleNode("HFile")

				If Not objBookFileNode Is Nothing Then
					sBookFilePath2 = objBookFileNode.InnerText
				End If

				If objHNode.Attributes.Count <> 0 Then
					If Not objHNode.Attributes(0) Is Nothing Then
						' The heading's second attribute is read as its file type; the first holds
						' its level.
						sBookFileType = objHNode.Attributes(1).InnerText
					End If
				End If

			End If

			objFavorites = New CFavorites
			sFavoritesLoc = objFavorites.Location

			sTOCFilePath = sFavoritesLoc & "KB_TOC.xml"
			' The acronym is generated from the TOC on disk before any TOC change is saved.
			sNewBookAcro = GetNewAcro(sTOCFilePath)

			If bPromoteWithChild = True Then

				' CreateBookAcroFile reads this layout: name, new acronym, file type, heading
				' file.
				arrShr(0) = sHName
				arrShr(1) = sNewBookAcro
				arrShr(2) = sBookFileType
				arrShr(3) = sBookFilePath2

				sBookACFile = CreateBookAcroFile(sFavoritesLoc, arrShr)

				sBookACFilePath = sFavoritesLoc & sBookACFile

				objBookDOMDoc = New XmlDocument

				Try
					'Load the document
					objBookDOMDoc.Load(sBookACFilePath)
				Catch excep As Exception

					' Raise error to the caller
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookACFilePath)

				End Try

				sTemp = "Book_Master/Book_Headings"
				objParentNode = objBookDOMDoc.SelectSingleNode(sTemp)

				'Loop through each child and promote its scope
				For Each objChildHNode In objHNode.ChildNodes

					'Check if H name node is found
					If objChildHNode.Name = "Heading" Then

						objSubHNode = objChildHNode
						'Promote the node
						objSubHNode.Attributes(0).InnerText = "H1"

						For Each objInnerBookFileNode In objSubHNode.ChildNodes

							'Check if H name node is found
							If objInnerBookFileNode.Name = "Heading" Then
								objInnerBookFileNode.Attributes(0).InnerText = "H2"
							End If
						Next
						' The heading belongs to the source document, so it must be imported
						' before it can be appended to the new book file.
						objImpNode = objBookDOMDoc.ImportNode(objSubHNode, True)

						'Append the new acrobat file
						objParentNode.AppendChild(objImpNode)
					End If
				Next

				'Save the changes in the xml file
				objBookDOMDoc.Save(sBookACFilePath)

			End If

			'Create the heading as per data repository
			arrShr(0) = sHName
			' GenerateBookNode reads a different layout: name in slot 0, acronym in slot 2, book
			' file in slot 4. Slots 1 and 3 are cleared of the previous layout.
			arrShr(1) = Nothing
			arrShr(2) = sNewBookAcro
			arrShr(3) = Nothing
			arrShr(4) = sBookACFile

			bHasChild = False

			' Without children the new book points straight at the heading's own file, and
			' bHasChild is True exactly in this case.
			If bPromoteWithChild = False Then
				arrShr(4) = sBookFilePath2

				bHasChild = True

			End If

			'Create book node
			objSubHNode = GenerateBookNode(objDOMDocument, arrShr, bHasChild)

			If sBookFileType = "FullLink" Then

				objBookFileNode = objSubHNode.SelectSingleNode("Book_File")

				If Not objBookFileNode Is Nothing Then
					If objBookFileNode.Attributes.Count <> 0 Then
						If Not objBookFileNode.Attributes(0) Is Nothing Then
							objBookFileNode.Attributes(0).InnerText = "FullLink"
						End If
					End If
				End If
			End If

			sTemp = "KB_Master/KB_Books"
			objBookFileDataNode = robjKBTOCDocument.SelectSingleNode(sTemp)

			' The book node is built in the source book's document, so it must be imported into
			' the TOC document before appending.
			objBookInnerDataNode = robjKBTOCDocument.ImportNode(objSubHNode, True)

			objBookFileDataNode.AppendChild(objBookInnerDataNode)

			'Save the changes in the toc document
			robjKBTOCDocument.Save(sTOCFilePath)

			'Delete the H node
			objParentNode = objHNode.ParentNode
			objParentNode.RemoveChild(objHNode)

			'Save the changes in the document
			objDOMDocument.Save(sBookFilePath)

			' When no Heading is left, the book file holds only its Book element. Its file details
			' go back into the TOC entry and the book file is deleted.
			sTemp = "Book_Master/Book_Headings/Heading"
			objParentNode = objDOMDocument.SelectSingleNode(sTemp)

			If objParentNode Is Nothing Then

				sTemp = "Book_Master/Book"
				objHNode = objDOMDocument.SelectSingleNode(sTemp)

				If Not objHNode Is Nothing Then
					'Read the book details
					For Each objChildHNode In objHNode.ChildNodes

						'Check if H name node is found
						If objChildHNode.Name = "Book_Name" Then
							arrShr(0) = objChildHNode.InnerText
						ElseIf objChildHNode.Name = "Book_File" Then
							arrShr(4) = objChildHNode.InnerText

							If objChildHNode.Attributes.Count <> 0 Then
								If Not objChildHNode.Attributes(0) Is Nothing Then
									' If Book_File has no attribute, sBookFileType keeps the type
									' read from the promoted heading.
									sBookFileType = objChildHNode.Attributes(0).InnerText
								End If
							End If
							'Check if H name node is found
						ElseIf objChildHNode.Name = "Book_Acro" Then
							arrShr(2) = objChildHNode.InnerText
						End If
					Next
				End If

				sTemp = "KB_Master/KB_Books/Book[Book_Acro = '" & arrShr(2) & "']/Book_File"

				objBookFileNode = robjKBTOCDocument.SelectSingleNode(sTemp)

				If Not objBookFileNode Is Nothing Then
					objBookFileNode.InnerText = arrShr(4)

					If objBookFileNode.Attributes.Count <> 0 Then
						If Not objBookFileNode.Attributes(0) Is Nothing Then

							objBookFileNode.Attributes(0).InnerText = sBookFileType
						End If
					Else

						' A Book_File without attributes gets a "type" attribute, so the file type
						' is not lost.
						objBookFileElement = CType(objBookFileNode, XmlElement)
						objBookFileElement.SetAttribute("type", sBookFileType)

					End If

				End If

				'Delete book file
				objFSO = New Interop.Scripting.FileSystemObject
				' The file was saved just above and is removed here, because the TOC entry now
				' uses the Book element's own file.
				objFSO.DeleteFile((sBookFilePath))

			End If

			Return True

		Catch excep As Exception

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = GetResString(gMSG_PROMOTE_NODE) & " " & CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXPromoteNode::PromoteH1Node()")

			Return False

		End Try

	End Function
End Class

Public Class CFavOCXNodes

	Public Sub New()

		Try

			' Creates an instance of the Utilities object
			Call Main()

		Catch excep As Exception

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXNodes::New()")

		End Try

	End Sub

	'Added:6-11-2002
	'Purpose: Function to move node UP
	'Inputs:  String -- Location of the element
	'Output:  TRUE -- Node is moved UP Successfully
	'         FALSE -- Node is not moved UP
	'***
	Public Function moveUPKBNode(ByVal sLocation As String) As Boolean

		Dim sTempPath As String
		Dim sBookFilePath As String
		Dim sParentNode As String
		Dim sChildNode As String
		Dim objDOMDoc As XmlDocument
		Dim objBookNodeList As XmlNodeList
		Dim arrShr() As String
		Dim iCount As Short
		Dim fOK As Boolean
		Dim objNodeToInsert As XmlNode
		Dim objNodeToReplace As XmlNode
		Dim objChildNode As XmlNode
		Dim objParentNode As XmlNode

		Try

			fOK = False

			sBookFilePath = DataReposityConstants.GetLocation(sLocation, sParentNode, sChildNode)

			sTempPath = sLocation.Replace("@kb@", "/")
			arrShr = sTempPath.Split("/"c)

			iCount = UBound(arrShr)

			' A location without a separator names a book by its acronym, and that book is
			' reordered in the TOC file. In Visual Basic an empty string equals Nothing, so an
			' empty location goes to the book-file branch instead.
			If iCount = 0 And Not (arrShr(0) = Nothing) Then

				Dim objFavorites As New CFavorites
				Dim sTOCFile As String
				Dim sFavoritesLoc As String
				Dim objDOMDoc1 As XmlDocument

				sFavoritesLoc = objFavorites.Location()
				sTOCFile = sFavoritesLoc & "KB_TOC.xml"
				objDOMDoc1 = New XmlDocument

				Try
					'Load the document
					objDOMDoc1.Load(sTOCFile)
				Catch excep As Exception

					' Raise error to the caller
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXNodes::moveUPKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sTOCFile)

				End Try

				sParentNode = "KB_Master/KB_Books/Book[Book_Acro = '" & sLocation & "']"

				objNodeToReplace = objDOMDoc1.SelectSingleNode(sParentNode)		'Selects the node
				If Not (objNodeToReplace Is Nothing) Then

					objParentNode = objNodeToReplace.ParentNode			'Find the parent node
					objChildNode = objNodeToReplace.PreviousSibling		'Find the previous sibling of the current node
					If Not (objChildNode Is Nothing) Then
						objNodeToInsert = objNodeToReplace

						If Not (objParentNode Is Nothing) Then
							' Removing the node first lets InsertBefore place it ahead of its
							' previous sibling. For books A, B, C with C selected, the order
							' becomes A, C, B.
							objParentNode.RemoveChild(objNodeToReplace)		'Remove the node to be replace by the node inserted
							objParentNode.InsertBefore(objNodeToInsert, objChildNode)

							objDOMDoc1.Save(sTOCFile)
							fOK = True
						End If
					End If
				End If

			Else
				objDOMDoc = New XmlDocument

				Try
					'Load the document
					objDOMDoc.Load(sBookFilePath)
				Catch excep As Exception

					' Raise error to the caller
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::moveUPKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFilePath)

				End Try

				objBookNodeList = objDOMDoc.SelectNodes(sParentNode)

				If objBookNodeList.Count > 0 Then

					For Each objNodeToReplace In objBookNodeList

						'Check if node text is equal to the selected text
						If Not objNodeToReplace.FirstChild Is Nothing Then

							If objNodeToReplace.FirstChild.InnerText = sChildNode Then

								objParentNode = objNodeToReplace.ParentNode			'Find the parent node
								objNodeToInsert = objNodeToReplace
								objChildNode = objNodeToReplace.PreviousSibling 	'Find the previous sibling of the current node

								If Not objChildNode Is Nothing Then

									If Not objParentNode Is Nothing Then

										' ReplaceChild moves the previous sibling into the current
										' node's slot and detaches the current node. InsertBefore
										' then puts it back ahead of that sibling. For children A,
										' B, C with C selected, the order becomes A, B and then A,
										' C, B.
										objParentNode.ReplaceChild(objChildNode, objNodeToInsert)		'Replace the current node with its previous sibling
										objParentNode.InsertBefore(objNodeToInsert, objChildNode)		'Insert the saved node in the replace node's previous position

										objDOMDoc.Save(sBookFilePath)
										fOK = True
									End If
								End If
								' Only the first heading whose name matches is considered. If it
								' is already first, nothing is saved and False is returned.
								Exit For
							End If
						End If
					Next
				End If
			End If

		Catch excep As Exception

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = GetResString(gMSG_MOVE_UP) & " " & CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXNodes::moveUPKBNode()")

			fOK = False

		End Try

		Return fOK

	End Function

	'Added:7-11-2002
	'Purpose: Function to move node DOWN
	'Inputs:  String -- Location of the element
	'Output:  TRUE -- Node is moved DOWN Successfully
	'         FALSE -- Node is not moved DOWN
	'***
	Public Function moveDownKBNode(ByVal sLocation As String) As Boolean

		Dim sTempPath As String
		Dim sBookFilePath As String
		Dim sParentNode As String
		Dim sChildNode As String
		Dim objDOMDoc As XmlDocument
		Dim objBookNodeList As XmlNodeList
		Dim arrShr() As String
		Dim iCount As Short
		Dim fOK As Boolean
		Dim objNodeToInsert As XmlNode
		Dim objNodeToReplace As XmlNode
		Dim objChildNode As XmlNode
		Dim objParentNode As XmlNode

		Try

			fOK = False

			sBookFilePath = DataReposityConstants.GetLocation(sLocation, sParentNode, sChildNode)

			sTempPath = sLocation.Replace("@kb@", "/")
			arrShr = sTempPath.Split("/"c)

			iCount = UBound(arrShr)

			' As in moveUPKBNode, a non-empty location without a separator is a book acronym in
			' the TOC file.
			If iCount = 0 And Not (arrShr(0) = Nothing) Then

				Dim objFavorites As New CFavorites
				Dim sTOCFile As String
				Dim sFavoritesLoc As String
				Dim objDOMDoc1 As XmlDocument

				sFavoritesLoc = objFavorites.Location()
				sTOCFile = sFavoritesLoc & "KB_TOC.xml"

				objDOMDoc1 = New XmlDocument

				Try
					'Load the document
					objDOMDoc1.Load(sTOCFile)
				Catch excep As Exception

					' Raise error to the caller
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::moveUPKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sTOCFile)

				End Try

				sParentNode = "KB_Master/KB_Books/Book[Book_Acro = '" & sLocation & "']"

				objNodeToReplace = objDOMDoc1.SelectSingleNode(sParentNode)		'Selects the node
				If Not (objNodeToReplace Is Nothing) Then

					objParentNode = objNodeToReplace.ParentNode			'Find the parent node
					objChildNode = objNodeToReplace.NextSibling		'Find the next sibling of the current node
					If Not (objChildNode Is Nothing) Then
						objNodeToInsert = objNodeToReplace

						' The next sibling is moved ahead of the selected book. For A, B, C with A
						' selected, the order becomes B, A, C.
						objParentNode.RemoveChild(objChildNode)		'Remove the next sibling
						objParentNode.InsertBefore(objChildNode, objNodeToInsert)

						'Save the xml document
						objDOMDoc1.Save(sTOCFile)

						fOK = True
					End If

				End If

			Else
				objDOMDoc = New XmlDocument

				Try
					'Load the document
					objDOMDoc.Load(sBookFilePath)
				Catch excep As Exception

					' Raise error to the caller
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::moveDownKBNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFilePath)

				End Try

				objBookNodeList = objDOMDoc.SelectNodes(sParentNode)

				If objBookNodeList.Count > 0 Then
					For Each objNodeToReplace In objBookNodeList
						'Check if node text is equal to the selected text
						If Not objNodeToReplace.FirstChild Is Nothing Then

							If objNodeToReplace.FirstChild.InnerText = sChildNode Then

								objParentNode = objNodeToReplace.ParentNode			'Find the parent node
								objNodeToInsert = objNodeToReplace
								objChildNode = objNodeToReplace.NextSibling 	'Find the next sibling of the current node

								If Not objChildNode Is Nothing Then

									' The next sibling takes the current node's slot, so its
									' NextSibling must be read only after that move. For A, B, C
									' with A selected, the order becomes B, C and then B, A, C.
									' When B was last, InsertBefore with Nothing appends, giving
									' B, A.
									objParentNode.ReplaceChild(objChildNode, objNodeToInsert)		'Replace the current node with its next sibling
									objParentNode.InsertBefore(objNodeToInsert, objChildNode.NextSibling)		'Insert the saved node after its next sibling

									objDOMDoc.Save(sBookFilePath)
									fOK = True
								End If
								' Only the first matching heading is considered. If it is already
								' last, nothing is saved and False is returned.
								Exit For

							End If
						End If
					Next
				End If
			End If

		Catch excep As Exception

			fOK = False

			' Error has occured
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description

			' Message
			gstrMsg = GetResString(gMSG_MOVE_DOWN) & " " & CStr(glngErrorNumber)
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXNodes::moveDownKBNode()")

		End Try

		Return fOK

	End Function
End Class
