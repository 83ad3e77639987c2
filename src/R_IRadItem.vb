''' <summary>
''' Ties an item to its owning R_FormBase, which can only be changed through R_SetFormParent.
''' </summary>
Friend Interface R_IRadItem
    ReadOnly Property R_FormParent() As R_FormBase
    Sub R_SetFormParent(ByVal poFormParent As R_FormBase)
    Sub R_SetResourcesId()
    Sub R_SetSizeItem(ByVal poSize As System.Drawing.Size)
End Interface
