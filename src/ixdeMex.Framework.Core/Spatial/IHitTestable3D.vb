' A contract for ray hit testing that adds hits to a caller-supplied shared list.
Imports System.Collections.Generic

Namespace Spatial
Public Interface IHitTestable3D
    Function HitTest(ray As Ray3D, hits As List(Of HitTestResult3D)) As Boolean
End Interface
End Namespace
