' Replacement for the maker's REL_FrontEndResources library (not the original): the anchor type of its message resource "TallaTec_msgrsc".
Namespace Global.REL_FrontEndResources

    ''' <summary>Marks the resource assembly; its resource is named "REL_FrontEndResources.TallaTec_msgrsc".</summary>
    Public Class Resources_Dummy_Class
    End Class

End Namespace
