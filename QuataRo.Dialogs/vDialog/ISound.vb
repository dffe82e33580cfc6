' Declares a sound that can be played with a single call.
Namespace vDialog
Public Interface ISound
    Sub Play()
End Interface
End Namespace
