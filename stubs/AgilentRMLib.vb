' Stand-in for the resource manager of AgilentRMLib, which cannot be had here: it opens sessions as
' VisaComLib's stand-in ResourceManager does.
Namespace AgilentRMLib

    Public Class SRMClsClass
        Inherits VisaComLib.ResourceManager
    End Class

End Namespace
