/*
 * Generates a box-like mesh whose top outline is a random jagged profile, adding only the faces
 * whose bits are set in ClosedSides. triangulate() builds one profile with getTopVectors and
 * passes that same list to every face routine, so the top strips, the two profile-shaped faces and
 * the end quads all share the same edge points. triangulateBase cuts the profile-shaped faces into
 * bands, and the local createRectangle turns a band into a triangle wherever two of its corners
 * coincide. The parameterless triangulate() wraps the whole process into a new MeshGeometry3D.
 */
using System;
using System.Diagnostics;
using System.Linq;
using SOLRITO.Graphic3D.Mesh;
using PM = System.Windows.Media.Media3D;
using WM = System.Windows.Media;

namespace SOLRITO.Graphic3D
{
   internal class EdgeTriangulator : BoxTriangulator
   {
      /// <summary>
      /// Slices below 3 is rejected; each count is then capped at 50, so a request for 80 slices
      /// yields 50.
      /// </summary>
      public EdgeTriangulator( int slices, int stacks, int layers )
         : base()
      {
         if ( slices < 3 )
         {
            throw new ArgumentException( "Slices < 3" );
         }

         Slices = Math.Min( slices, 50 );
         Layers = Math.Min( layers, 50 );
         Stacks = Math.Min( stacks, 50 );
      }

      public EdgeTriangulator( PM.Point3D center, PM.Vector3D size, int slices, int stacks, int layers )
         : this( slices, stacks, layers )
      {
         Center =  center;
         Size =  size;
      }

      public int Slices { get; set; }
      public int Stacks { get; set; }
      public int Layers { get; set; }


      public override void triangulate( PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         // One profile serves every face, so adjoining faces meet at identical points; a separate
         // getTopVectors call per face would give each face its own random outline.
         var topVectors = getTopVectors();

         // Bits of ClosedSides pick the faces: 1 left, 2 right, 4 triangulateFront, 8
         // triangulateRear, 16 the jagged top, 32 the rectangle G, F, E, H.
         if ( 1 == ( (int)ClosedSides & 1 ) ) triangulateLeft( topVectors, vertices, normals, indices, textures );
         if ( 2 == ( (int)ClosedSides & 2 ) ) triangulateRight( topVectors, vertices, normals, indices, textures );
         if ( 4 == ( (int)ClosedSides & 4 ) ) triangulateFront( topVectors, vertices, normals, indices, textures );
         if ( 8 == ( (int)ClosedSides & 8 ) ) triangulateRear( topVectors, vertices, normals, indices, textures );
         if ( 16 == ( (int)ClosedSides & 16 ) ) triangulateTop( topVectors, vertices, normals, indices, textures );
         if ( 32 == ( (int)ClosedSides & 32 ) ) MeshGeneratorBase.createRectangle( G, F, E, H, false, vertices, normals, indices, textures );
      }

      /// <summary>
      /// Returns Slices + 1 points relative to Center, with Z left at 0. The two ends sit at X =
      /// ±Size.X/2 and Y = -Size.Y/2; each interior point is one xStep right of the previous one,
      /// with a random Y between 0 and 0.99 times Size.Y, since Next(0, 100) excludes 100. Example:
      /// Size.X 8 and Slices 4 give xStep 2 and X values -4, -2, 0, 2, 4. A new Random is created
      /// on each call.
      /// </summary>
      protected PM.Vector3DCollection getTopVectors()
      {
         var topVectors =  new PM.Vector3DCollection();

         int min = 0, max = 100;
         var random = new Random();
         double xStep = Size.X / Slices;
         topVectors.Add( new PM.Vector3D( -Size.X / 2d, -Size.Y / 2d, 0 ) );
         for ( int i = 1; i <= Slices - 1; i++ )
         {
            var t = topVectors[i - 1];
            var step = new PM.Vector3D()
            {
               X = t.X + xStep,
               Y = Size.Y * ((double)random.Next( min, max ) / 100d)
            };

            topVectors.Add( step );
         }

         topVectors.Add( new PM.Vector3D( Size.X / 2d, -Size.Y / 2d, 0 ) );

         return topVectors;
      }

      /// <summary>
      /// Each profile segment gets Stacks strips running across Z from -Size.Z/2 to +Size.Z/2;
      /// Math.Min stops rounding from pushing the last edge past Size.Z. Example: Size.Z 4 and
      /// Stacks 2 give stepY 2 and strips at Z offsets -2..0 and 0..2.
      /// </summary>
      protected void triangulateTop( PM.Vector3DCollection topVectors, PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         var stepY =  Size.Z / Stacks;


         for ( int i = 1; i < topVectors.Count; i++ )
         {
            for ( int j = 0; j < Stacks; j++ )
            {
               var ruA =  Center + topVectors[i - 1] + ( new PM.Vector3D( 0, 0, -0.5 ) * Size.Z ) + ( new PM.Vector3D( 0, 0, 1 ) * Math.Min( j * stepY, Size.Z ) );
               var luA =  Center + topVectors[i - 1] + ( new PM.Vector3D( 0, 0, -0.5 ) * Size.Z ) + ( new PM.Vector3D( 0, 0, 1 ) * Math.Min( ( j + 1 ) * stepY, Size.Z ) );
               var luB =  Center + topVectors[i] + ( new PM.Vector3D( 0, 0, -0.5 ) * Size.Z ) + ( new PM.Vector3D( 0, 0, 1 ) * Math.Min( ( j + 1 ) * stepY, Size.Z ) );
               var ruB =  Center + topVectors[i] + ( new PM.Vector3D( 0, 0, -0.5 ) * Size.Z ) + ( new PM.Vector3D( 0, 0, 1 ) * Math.Min( j * stepY, Size.Z ) );

               MeshGeneratorBase.createRectangle( ruA, luA, luB, ruB, true, vertices, normals, indices, textures );
            }
         }
      }

      /// <summary>
      /// Front and rear are the same profile-shaped face placed at +Size.Z/2 and -Size.Z/2; only
      /// the showsFront flag passed to the triangle builders differs.
      /// </summary>
      protected void triangulateFront( PM.Vector3DCollection topVectors, PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         triangulateBase( topVectors, new PM.Vector3D( 0, 0, 0.5 ) * Size.Z, true, vertices, normals, indices, textures );
      }

      protected void triangulateRear( PM.Vector3DCollection topVectors, PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         triangulateBase( topVectors, new PM.Vector3D( 0, 0, -0.5 ) * Size.Z, false, vertices, normals, indices, textures );
      }

      protected void triangulateLeft( PM.Vector3DCollection topVectors, PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         var ruA =  H; // Front/Left, Bottom
         var luA =  E; // Rear/Left, Bottom
         // These corners are built from Center, so they meet the H/E corners.
         var luB =  Center + topVectors[0] + ( new PM.Vector3D( 0, 0, 0.5 ) * Size.Z ); // Rear/Left, Up
         var ruB =  Center + topVectors[0] + ( new PM.Vector3D( 0, 0, -0.5 ) * Size.Z ); // Front/Left, Up

         // Point3D.Equals compares exact coordinates, so the face is skipped only when the profile
         // end lands exactly on both base corners, which would leave a face with no area.
         if ( !PM.Point3D.Equals( ruA, ruB ) || !PM.Point3D.Equals( luA, luB ) )
         {
            MeshGeneratorBase.createRectangle( ruA, luA, luB, ruB, true, vertices, normals, indices, textures );
         }
      }

      /// <summary>
      /// Mirrors triangulateLeft, using the last profile point and the corners F and G.
      /// </summary>
      protected void triangulateRight( PM.Vector3DCollection topVectors, PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         var ruA =  F; // Front/Right, Bottom
         var luA =  G; // Rear/Right, Bottom
         var luB =  Center + topVectors[topVectors.Count - 1] + ( new PM.Vector3D( 0, 0, -0.5 ) * Size.Z ); // Rear/Right, Up
         var ruB =  Center + topVectors[topVectors.Count - 1] + ( new PM.Vector3D( 0, 0, 0.5 ) * Size.Z ); // Front/Right, Up

         if ( !PM.Point3D.Equals( ruA, ruB ) || !PM.Point3D.Equals( luA, luB ) )
         {
            MeshGeneratorBase.createRectangle( ruA, luA, luB, ruB, true, vertices, normals, indices, textures );
         }
      }

      /// <summary>
      /// Each segment t to u is cut into Layers horizontal bands of height Size.Y / Layers,
      /// starting at the bottom edge. Band corners above the profile are pulled down onto it, and
      /// the loop stops once both upper corners reach the profile. If the bands end below the
      /// profile, one cap piece joins the last band top to the profile points.
      /// </summary>
      private void triangulateBase( PM.Vector3DCollection topVectors, PM.Vector3D zVector, bool showsFront, PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         PM.Point3D A = default( PM.Point3D );
         PM.Point3D B = default( PM.Point3D );
         PM.Point3D C = default( PM.Point3D );
         PM.Point3D D = default( PM.Point3D );
         var lux = Center + zVector;
         var luyStep = Size.Y / Layers;

         for ( int i = 1; i < topVectors.Count; i++ )
         {
            var t = topVectors[i - 1];
            var u = topVectors[i];
            var rua = ( lux + ( new PM.Vector3D( 1, 0, 0 ) * t.X ) + ( new PM.Vector3D( 0, -0.5, 0 ) * Size.Y ) );
            var rub = ( lux + ( new PM.Vector3D( 1, 0, 0 ) * u.X ) + ( new PM.Vector3D( 0, -0.5, 0 ) * Size.Y ) );
            for ( int j = 0; j < Layers; j++ )
            {
               A = rua + ( new PM.Vector3D( 0, j, 0 ) * luyStep );
               B = rub + ( new PM.Vector3D( 0, j, 0 ) * luyStep );
               C = rub + ( new PM.Vector3D( 0, j + 1, 0 ) * luyStep );
               D = rua + ( new PM.Vector3D( 0, j + 1, 0 ) * luyStep );
               // Math.Min returns the profile value itself once it is the lower one, which is what
               // lets the exact equality tests below succeed.
               A.Y =  Math.Min( lux.Y + t.Y, A.Y );
               B.Y =  Math.Min( lux.Y + u.Y, B.Y );
               C.Y =  Math.Min( lux.Y + u.Y, C.Y );
               D.Y =  Math.Min( lux.Y + t.Y, D.Y );


               createRectangle( A, B, C, D, showsFront, vertices, normals, indices, textures );

               // Both upper corners lie on the profile, so any higher band would be empty.
               if ( C.Y == lux.Y + u.Y && D.Y == lux.Y + t.Y )
               {
                  break;
               }
            }

            // Example with Size.Y 4, Layers 2 and lux.Y 0: the bands span -2..0 and 0..2. For t.Y
            // 1 and u.Y 3 the second band ends with D.Y 1 and C.Y 2, still below u, so a cap from
            // D and C up to lux + u and lux + t is added; its first and last corners are the same
            // point, so it becomes a triangle.
            if ( C.Y != lux.Y + u.Y || D.Y != lux.Y + t.Y )
            {
               A = D;
               B = C;
               C = lux + u;
               D = lux + t;

               createRectangle( A, B, C, D, showsFront, vertices, normals, indices, textures );
            }
         }
      }

      /// <summary>
      /// A quad becomes a triangle when A equals D or B equals C, as happens when a band corner has
      /// been clamped onto a profile point; otherwise the full rectangle is emitted.
      /// </summary>
      protected void createRectangle( PM.Point3D A, PM.Point3D B, PM.Point3D C, PM.Point3D D, bool showsFront,
                                       PM.Point3DCollection vertices, PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         if ( PM.Point3D.Equals( A, D ) )
         {
            MeshGeneratorBase.createTriangel( A, B, C, showsFront, vertices, normals, indices, textures );
         }
         else if ( PM.Point3D.Equals( B, C ) )
         {
            MeshGeneratorBase.createTriangel( A, B, D, showsFront, vertices, normals, indices, textures );
         }
         else
         {
            MeshGeneratorBase.createRectangle( A, B, C, D, showsFront, vertices, normals, indices, textures );
         }
      }

      /// <summary>
      /// Create polygon to fill complete side
      /// </summary>
      [DebuggerStepThrough]
      public PM.MeshGeometry3D triangulate()
      {
         // The collections are detached from the mesh while they are filled and reattached
         // afterwards, so the mesh does not react to each single Add.
         var result = new PM.MeshGeometry3D();

         var vertices = result.Positions;
         var normals = result.Normals;
         var indices = result.TriangleIndices;
         var textures = result.TextureCoordinates;

         result.Positions = null;
         result.Normals = null;
         result.TriangleIndices = null;
         result.TextureCoordinates = null;

         this.triangulate( vertices, normals, indices, textures );

         result.TextureCoordinates = textures;
         result.TriangleIndices = indices;
         result.Normals = normals;
         result.Positions = vertices;

         return result;
      }
   }
}
