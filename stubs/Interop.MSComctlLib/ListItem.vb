' Stand-in for the common controls' type library (this machine has no ActiveX). The start checks
' that Interop.MSComctlLib.dll stands beside StartApp.exe; the hit list reads its rows as the
' list view's own items, so nothing in it is called.
