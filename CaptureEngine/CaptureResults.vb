Public Enum DesktopCaptureResult
    Success
    ' No frame this time, for instance when the region has no picture area.
    RegionNotReady
End Enum

Public Enum AudioCaptureResult
    Success
End Enum
