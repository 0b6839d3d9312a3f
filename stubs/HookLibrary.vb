' Stand-in for the engine's keyboard hook library HookLibrary: the type YSHotkeyAction takes.

Namespace HookLibrary

    Public Class KeyStroke
    End Class

End Namespace
