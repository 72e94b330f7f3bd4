// Stand-in for Petzold.Media3D: the mesh rebuild shared by MeshGeneratorBase and ModelVisualBase.
using System;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Petzold.Media3D
{
    internal static class Mesh
    {
        /// <summary>Detaches the mesh's collections, lets fill change them and attaches them again.</summary>
        public static void Rebuild(MeshGeometry3D mesh, Action<Point3DCollection, Vector3DCollection, Int32Collection, PointCollection> fill)
        {
            Point3DCollection vertices = mesh.Positions;
            Vector3DCollection normals = mesh.Normals;
            Int32Collection indices = mesh.TriangleIndices;
            PointCollection textures = mesh.TextureCoordinates;
            mesh.Positions = null;
            mesh.Normals = null;
            mesh.TriangleIndices = null;
            mesh.TextureCoordinates = null;

            fill(vertices, normals, indices, textures);

            mesh.TextureCoordinates = textures;
            mesh.TriangleIndices = indices;
            mesh.Normals = normals;
            mesh.Positions = vertices;
        }
    }
}
