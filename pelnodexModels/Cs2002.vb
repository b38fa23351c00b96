Namespace Cs2002
End Namespace
