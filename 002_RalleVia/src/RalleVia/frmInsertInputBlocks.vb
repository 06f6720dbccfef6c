' Declares the frmInsertInputBlocks class, which has no members of its own here.
Namespace RalleVia
Public Class frmInsertInputBlocks

End Class
End Namespace
