' Stand-in for the maker's HookLibrary, which cannot be had here: only the KeyStroke type that the
' engine's hotkey call names; nothing in it is called.
Namespace HookLibrary

    Public Class KeyStroke
    End Class

End Namespace
