' Acts as an MSXML SAX content handler that collects keyword strings while a parser walks an XML
' file. Only startElement does work; the other callbacks are empty. For each Keyword element, it
' reads the word attribute and passes it through KB_General.GNCheckSpecialCharecters. If the
' result contains msPartialWord, it appends the result to msArraySearchWords. The caller sets
' msPartialWord before parsing, then reads getArray and NumberOfSearchWords.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Public Class CMasterKeyWordsReader
	Implements Interop.MSXML2.IVBSAXContentHandler



	'	'==========================================
	'	'This class provides functionality to   '
	'	'read xml file containing the KeyWords. 							 '
	'	'==========================================


	Private Const msTAG_SEARCHITEM As String = "Keyword"
	''' <summary>
	''' Attribute read from each Keyword element to get the candidate word.
	''' </summary>
	Private Const msATT_SEARCHITEM_WORD As String = "word"
	'handles the error message in messagebox
	Private Const msCLASS_NAME As String = "CMasterKeyWordsReader::"
	'holds the array of the search words
	Private msArraySearchWords() As String
	''' <summary>
	''' Number of stored words and the index the next match is written to.
	''' </summary>
	Private miCount As Integer

	''' <summary>
	''' Substring each word must contain, matched case-insensitively; startElement reads it for
	''' every element, so set it before parsing.
	''' </summary>
	Public msPartialWord As String


	Private Sub MSXML2_IVBSAXContentHandler_characters(ByRef text As String) Implements Interop.MSXML2.IVBSAXContentHandler.characters

	End Sub

	Private WriteOnly Property MSXML2_IVBSAXContentHandler_documentLocator() As Interop.MSXML2.IVBSAXLocator Implements Interop.MSXML2.IVBSAXContentHandler.documentLocator
		Set(ByVal Value As Interop.MSXML2.IVBSAXLocator)

		End Set
	End Property

	''' <summary>
	''' Setting this moves the write index: after setting 0, the next match goes into slot 0 and
	''' ReDim Preserve shrinks the array to one element.
	''' </summary>
	Public Property NumberOfSearchWords() As Integer
		Get
			Try
				NumberOfSearchWords = miCount
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
			End Try
		End Get
		Set(ByVal Value As Integer)
			Try
				miCount = Value
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
			End Try
		End Set
	End Property

	Private Sub MSXML2_IVBSAXContentHandler_endDocument() Implements Interop.MSXML2.IVBSAXContentHandler.endDocument

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_endPrefixMapping(ByRef strPrefix As String) Implements Interop.MSXML2.IVBSAXContentHandler.endPrefixMapping

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_ignorableWhitespace(ByRef strChars As String) Implements Interop.MSXML2.IVBSAXContentHandler.ignorableWhitespace

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_processingInstruction(ByRef target As String, ByRef data As String) Implements Interop.MSXML2.IVBSAXContentHandler.processingInstruction

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_skippedEntity(ByRef strName As String) Implements Interop.MSXML2.IVBSAXContentHandler.skippedEntity

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_startDocument() Implements Interop.MSXML2.IVBSAXContentHandler.startDocument

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String) Implements Interop.MSXML2.IVBSAXContentHandler.startPrefixMapping

	End Sub

	Private Sub MSXML2_IVBSAXContentHandler_startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal attributes As Interop.MSXML2.IVBSAXAttributes) Implements Interop.MSXML2.IVBSAXContentHandler.startElement
		'==========================================
		'
		'   INPUTS:     Self-Explanatory
		'
		'   This method gets the SearchWords from xml
		'
		'==========================================
		Try
			Dim lvValue As Object

			' StrComp compares the local name with the binary default here, so a lowercase keyword
			' element is skipped.
			If StrComp(strLocalName, msTAG_SEARCHITEM) = 0 Then
				' The attribute is looked up under the element's own namespace URI.
				lvValue = attributes.getValueFromName(strNamespaceURI, msATT_SEARCHITEM_WORD)
				lvValue = KB_General.GNCheckSpecialCharecters(CStr(lvValue))
				' CompareMethod.Text ignores case, so partial word "net" matches "Network" with
				' InStr returning 1.
				If InStr(1, CStr(lvValue), msPartialWord, CompareMethod.Text) > 0 Then
					'get the KeyWords
					ReDim Preserve msArraySearchWords(miCount)
					' The preceding ReDim Preserve grows the array by one first: with miCount 2,
					' the upper bound becomes 2, the word lands at index 2 and the count becomes
					' 3.
					msArraySearchWords(miCount) = CStr(lvValue)
					miCount = miCount + 1
				End If
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
		End Try
	End Sub

	Public Function getArray() As String()
		'==========================================
		'
		'   INPUTS:     Self-Explanatory
		'
		'   Returns resultant array with the search words
		'
		'==========================================
		Try
			' The caller gets a copy, so changes to the returned array do not touch the collected
			' words.
			getArray = VB6.CopyArray(msArraySearchWords)
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
		End Try
	End Function

	''' <summary>
	''' Does nothing; all collection happens in startElement.
	''' </summary>
	Private Sub MSXML2_IVBSAXContentHandler_endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String) Implements Interop.MSXML2.IVBSAXContentHandler.endElement
		Try
		Catch ex As Exception
		End Try
	End Sub


End Class
