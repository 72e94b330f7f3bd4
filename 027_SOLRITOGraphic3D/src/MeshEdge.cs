/*
 * Builds a WPF mesh for a thin slab whose upper edge is a random jagged line. It has a front face
 * at Z = +Depth/2, a back face at Z = -Depth/2 with the same outline, and a band joining the two
 * jagged edges. Triangulate clears the collections and builds these parts in that order. The back
 * face and the band read earlier vertices back by fixed offsets from the end of the list, so the
 * front face must come first. Only one stack and one layer are handled; larger values reach
 * NotImplementedException.
 */
using System;
using System.Diagnostics;
using System.Windows;
using SOLRITO.Graphic3D.Mesh;
using PM = System.Windows.Media.Media3D;
using W = System.Windows;
using WM = System.Windows.Media;

namespace SOLRITO.Graphic3D
{
   internal class MeshEdge : MeshGeneratorBase
   {
      public static readonly DependencyProperty DepthProperty =
         DependencyProperty.Register( "Depth", typeof( double ), typeof( MeshEdge ),
         new PropertyMetadata( 1.0, PropertyChanged ) );

      public static readonly DependencyProperty WidthProperty =
         DependencyProperty.Register( "Width", typeof( double ), typeof( MeshEdge ),
         new PropertyMetadata( 5.0, PropertyChanged ) );

      public static readonly DependencyProperty HeightProperty =
         DependencyProperty.Register( "Height", typeof( double ), typeof( MeshEdge ),
         new PropertyMetadata( 0.25, PropertyChanged ) );

      /// <summary>
      /// The three counts are checked by ValidateDivisions, so SetValue rejects zero or negative
      /// values; the Triangulate below also requires Stacks and Layers to be 1.
      /// </summary>
      public static readonly DependencyProperty StacksProperty =
        DependencyProperty.Register( "Stacks", typeof( int ), typeof( MeshEdge ),
        new PropertyMetadata( 1, PropertyChanged ), ValidateDivisions );

      public static readonly DependencyProperty SlicesProperty =
        DependencyProperty.Register( "Slices", typeof( int ), typeof( MeshEdge ),
        new PropertyMetadata( 50, PropertyChanged ), ValidateDivisions );

      public static readonly DependencyProperty LayersProperty =
        DependencyProperty.Register( "Layers", typeof( int ), typeof( MeshEdge ),
        new PropertyMetadata( 1, PropertyChanged ), ValidateDivisions );

      public static readonly DependencyProperty FrequencyProperty =
         DependencyProperty.Register( "Frequency", typeof( double ), typeof( MeshEdge ),
         new PropertyMetadata( 5.0, PropertyChanged ) );


      public MeshEdge() : base()
      { }

      public double Depth
      {
         [DebuggerStepThrough]
         get { return (double)GetValue( DepthProperty ); }
         [DebuggerStepThrough]
         set { SetValue( DepthProperty, value ); }
      }

      public double Width
      {
         [DebuggerStepThrough]
         get { return (double)GetValue( WidthProperty ); }
         [DebuggerStepThrough]
         set { SetValue( WidthProperty, value ); }
      }

      public double Height
      {
         [DebuggerStepThrough]
         get { return (double)GetValue( HeightProperty ); }
         [DebuggerStepThrough]
         set { SetValue( HeightProperty, value ); }
      }

      public int Stacks
      {
         [DebuggerStepThrough]
         get { return (int)GetValue( StacksProperty ); }
         [DebuggerStepThrough]
         set { SetValue( StacksProperty, value ); }
      }

      public int Slices
      {
         [DebuggerStepThrough]
         get { return (int)GetValue( SlicesProperty ); }
         [DebuggerStepThrough]
         set { SetValue( SlicesProperty, value ); }
      }

      public int Layers
      {
         [DebuggerStepThrough]
         get { return (int)GetValue( LayersProperty ); }
         [DebuggerStepThrough]
         set { SetValue( LayersProperty, value ); }
      }

      public double Frequency
      {
         [DebuggerStepThrough]
         get { return (double)GetValue( FrequencyProperty ); }
         [DebuggerStepThrough]
         set { SetValue( FrequencyProperty, value ); }
      }



      private static bool ValidateDivisions( object obj )
      {
         return (int)obj > 0;
      }

      /// <summary>
      /// Freezable cloning calls this to get a fresh MeshEdge, and the property values are then
      /// copied onto it.
      /// </summary>
      protected override W.Freezable CreateInstanceCore()
      {
         return new MeshEdge();
      }

      protected override void Triangulate( W.DependencyPropertyChangedEventArgs args, PM.Point3DCollection vertices,
         PM.Vector3DCollection normals, WM.Int32Collection indices, WM.PointCollection textures )
      {
         // Clearing first makes index start at 0, so every offset read back below counts only
         // vertices added in this call.
         vertices.Clear();
         normals.Clear();
         indices.Clear();
         textures.Clear();

         /* Outher side triangulation */
         double x, y, z;
         // -lu caps the random peak height: with Height 0.25 the interior points rise from 0 up to
         // just under 0.12375, while the ends and the bottom stay at -0.125.
         double lu = -Height / 2d * .99;
         int index = 0;

         x = Width / 2d;
         index = vertices.Count;

         z = Depth / 2;


         // Front grid: row 0 is the jagged top edge and row 1 the flat bottom edge, each with
         // Slices + 1 points.
         for ( int j = 0; j <= Stacks; j++ )
         {
            y = Height / 2 - j * Height / Stacks;
            x = -Width / 2d;

            var random = new Random();

            double xStep = Width / Slices;

            double s = 0;
            for ( int i = 0; i <= Slices; i++ )
            {
               switch ( j )
               {
                  case 0:
                     {
                        if ( i == 0 )
                        {
                           x = -Width / 2d;
                           y = -Height / 2d;
                        }
                        else if ( i == Slices )
                        {
                           x = Width / 2d;
                           y = -Height / 2d;
                        }
                        else
                        {
                           // An odd step advances by a random s of 0.5 to 1.49 times xStep and the
                           // following even step by 2 - s, so even-indexed points land back on the
                           // regular grid. Example: Width 5 and Slices 50 give xStep 0.1; with s =
                           // 1.2, point 1 sits at -2.38 and point 2 at -2.30.
                           if ( i % 2 != 0 )
                           {
                              s = random.Next( 50, 150 ) / 100f;
                              x += s * xStep;
                           }
                           else
                           {
                              x += ( 2d - s ) * xStep;
                           }
                           y = random.NextDouble() * ( -lu );
                        }
                        break;
                     }

                  case 1:
                     {
                        y = -Height / 2d;
                        // Count - Slices - 1 is the row 0 point with the same i, so each bottom
                        // point lies straight below its jagged point.
                        x = vertices[vertices.Count - Slices - 1].X;
                        break;
                     }

                  default:
                     throw new NotImplementedException();
               }

               var P = new PM.Point3D( x, y, z );

               vertices.Add( P );
               // Subtracting the same point at z = 0 gives the normal (0, 0, Depth/2) for each
               // front vertex.
               normals.Add( P - new PM.Point3D( x, y, 0 ) );
               textures.Add( new W.Point( (double)i / (double)( Slices ), (double)j / (double)( Stacks ) ) );
            }
         }

         // Each cell gives two triangles: (top i, bottom i, top i+1) and (top i+1, bottom i,
         // bottom i+1). The row count comes from Layers, while the grid holds Stacks + 1 rows.
         for ( int i = 0; i < Layers; i++ )
         {
            for ( int j = 0; j < Slices; j++ )
            {
               indices.Add( index + i * ( Slices + 1 ) + j );
               indices.Add( index + ( i + 1 ) * ( Slices + 1 ) + j );
               indices.Add( index + i * ( Slices + 1 ) + j + 1 );
               indices.Add( index + i * ( Slices + 1 ) + j + 1 );
               indices.Add( index + ( i + 1 ) * ( Slices + 1 ) + j );
               indices.Add( index + ( i + 1 ) * ( Slices + 1 ) + j + 1 );
            }
         }



         /* Inner side triangulation */

         double xi, yi, zi;

         index = vertices.Count;

         zi = -Depth / 2;


         for ( int j = 0; j <= Stacks; j++ )
         {
            yi = Height / 2 - j * Height / Stacks;

            for ( int i = 0; i <= Slices; i++ )
            {
               switch ( j )
               {
                  case 0:
                     {
                        PM.Point3D l;
                        // When back point i of row 0 is added, Count is 2(Slices + 1) + i, so this
                        // reads front row 0 point i. In row 1 the same offset reaches front row 1,
                        // which is why both cases match.
                        l = vertices[vertices.Count - ( 2 * ( Slices + 1 ) )];
                        xi = l.X;
                        yi = l.Y;
                        break;
                     }

                  case 1:
                     {
                        PM.Point3D l;
                        l = vertices[vertices.Count - 2 * ( Slices + 1 )];
                        xi = l.X;
                        yi = l.Y;
                        break;
                     }

                  default:
                     throw new NotImplementedException();
               }

               var P = new PM.Point3D( xi, yi, zi );

               vertices.Add( P );
               // This normal works out to (0, 0, -9 * zi), which is (0, 0, 4.5) for Depth 1.
               normals.Add( P - new PM.Point3D( xi, yi, 10 * zi ) );
               textures.Add( new W.Point( (double)i / (double)( Slices ), (double)j / (double)( Stacks ) ) );
            }
         }



         for ( int j = 0; j < Stacks; j++ )
         {
            for ( int i = 0; i < Slices; i++ )
            {
               indices.Add( index + j * ( Slices + 1 ) + i );
               indices.Add( index + ( j + 1 ) * ( Slices + 1 ) + i );
               indices.Add( index + j * ( Slices + 1 ) + i + 1 );
               indices.Add( index + j * ( Slices + 1 ) + i + 1 );
               indices.Add( index + ( j + 1 ) * ( Slices + 1 ) + i );
               indices.Add( index + ( j + 1 ) * ( Slices + 1 ) + i + 1 );
            }
         }



         /* Connect outher and inner side */
         index = vertices.Count;

         y = (double)Height / 2d;
         // At k = 0, Count is 4(Slices + 1) + i, so the offset reaches front row 0 point i. At k =
         // 1, Count is 5(Slices + 1) + i and the offset 3(Slices + 1) reaches back row 0 point i.
         // This joins the two jagged edges, and both offsets assume Stacks 1.
         for ( int k = 0; k <= Layers; k++ )
         {
            for ( int i = 0; i <= Slices; i++ )
            {
               PM.Point3D P;
               switch ( k )
               {
                  case 0:
                     {
                        P = vertices[vertices.Count - ( 4 * ( Slices + 1 ) )];
                        break;
                     }
                  case 1:
                     {

                        P = vertices[vertices.Count - ( 3 * ( Slices + 1 ) )];
                        break;
                     }
                  default:
                     // Any Layers above 1 reaches this at k = 2.
                     throw new NotImplementedException();
               }
               x = P.X;
               y = P.Y;
               zi = P.Z;
               PM.Point3D R = new PM.Point3D( x, y, zi );
               vertices.Add( R );
               textures.Add( new W.Point( (double)i / (double)( Slices ), (double)k / (double)( Layers ) ) );
            }
         }

         // The band's rows use the same two-triangle pattern per cell as the faces.
         for ( int k = 0; k < Layers; k++ )
         {
            for ( int i = 0; i < Slices; i++ )
            {
               int i0 = index + k * ( Slices + 1 ) + i;
               int i1 = index + ( k + 1 ) * ( Slices + 1 ) + i;
               int i2 = index + k * ( Slices + 1 ) + i + 1;
               indices.Add( i0 );
               indices.Add( i1 );
               indices.Add( i2 );

               i0 = index + k * ( Slices + 1 ) + i + 1;
               i1 = index + ( k + 1 ) * ( Slices + 1 ) + i;
               i2 = index + ( k + 1 ) * ( Slices + 1 ) + i + 1;
               indices.Add( i0 );
               indices.Add( i1 );
               indices.Add( i2 );
            }
         }
      }
   }
}
