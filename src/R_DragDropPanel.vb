''' <summary>
''' A Windows Forms panel subclass that adds no members of its own.
''' </summary>
Public Class R_DragDropPanel
    Inherits System.Windows.Forms.Panel

End Class
