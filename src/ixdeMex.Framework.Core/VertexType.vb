' Lists the primitive topologies: points, lines or triangles.
Imports System.Runtime.CompilerServices

Public Enum VertexType
    PointList
    LineList
    TriangleList
End Enum
