' Stand-in for the keyboard hook library: KeyStroke, the hot key the engine hands to a module's
' YSHotkeyAction. The code names only the type and reads none of its members, so it has none.
Public Class KeyStroke
End Class
