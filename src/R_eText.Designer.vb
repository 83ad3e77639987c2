Public Class R_eText

    Public Enum R_TextDelete
        Delete
        DeleteAll
    End Enum

    Public Enum R_TextSaveBatch
        Save
        SaveAsDraft
        SaveAll
    End Enum

    Public Enum R_TextCancel
        Cancel
        Discard
        Abort
    End Enum

    Public Enum R_TextSave
        Save
        SaveAndNext
        SaveAsDraft
        SaveAsDraftAndNext
    End Enum

    Public Enum R_TextCrystalButton
        Ok
        Print
    End Enum
End Class
