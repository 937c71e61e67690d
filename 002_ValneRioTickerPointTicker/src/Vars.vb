' Holds the shared library instance used for logging.
Imports ValneRio.Library
Public Module Vars
    Public pplib As Library.Application
End Module
