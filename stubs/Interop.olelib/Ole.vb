' Stand-in for the OLE interfaces the hit highlighter uses to walk a page's frames (this machine
' has no COM). The page view's document implements IOleContainer.
Public Enum OLECONTF
    OLECONTF_EMBEDDINGS = 1
End Enum

Public Interface IUnknown
End Interface

Public Interface IEnumUnknown
    ''' <summary>0 when an object was fetched into rgelt, 1 when there are no more.</summary>
    Function [Next](ByVal celt As Integer, ByRef rgelt As IUnknown, ByVal pceltFetched As Integer) As Integer
End Interface

Public Interface IOleContainer
    Function EnumObjects(ByVal grfFlags As OLECONTF, ByRef ppenum As IEnumUnknown) As Integer
End Interface
