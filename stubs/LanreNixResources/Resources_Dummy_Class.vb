' Replacement for the maker's LanreNixResources library (not the original): the anchor type of its message resources "TallaTec_msgrsc" and "LanreNix".
Namespace Global.LanreNixResources

    ''' <summary>Marks the resource assembly; its resources are named "LanreNixResources.&lt;BaseName&gt;".</summary>
    Public Class Resources_Dummy_Class
    End Class

End Namespace
