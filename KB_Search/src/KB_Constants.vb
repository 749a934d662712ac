Namespace Global.KB_Constants
    ''' <summary>Constants of the search's pre-find step (CPreFindHandler).</summary>
    Public Module GlobalConstants
        Public Enum enumTraverseDirection
            tdTop
            tdBottom
        End Enum

        ''' <summary>Which link list of an index entry a traversal reads.</summary>
        Public Enum enumNodeCode
            ncArrKBLinks
            ncArrUniqueKBLinks
        End Enum

        Public Const DF_STR_NULL As String = ""
        Public Const DF_STR_SEMICOL As String = ";"
        Public Const DF_STR_COMMA As String = ","
        ''' <summary>Set to True to test searches without the first-words optimization.</summary>
        Public Const DF_TEST_MODE_NO_FIRST_OPT As Boolean = False
    End Module
End Namespace
