/*
 * Builds a fixed catalogue of reinforcement meshes and exposes it, with three small lookup lists,
 * through static properties. The static constructor runs once and fills MeshValues with 68
 * MeshType entries in a fixed order. Each entry gets its own four bar lists, filled by counted
 * loops of MeshBar objects. Bars in a vertical list always get Direction 0 and bars in a
 * horizontal list Direction 90, the two values Direction returns. In most lists the first bar has
 * Distance 0 and each later bar a fixed spacing, so a run of 16 bars at 150 sums to 15 × 150 =
 * 2250. MeshTypes, Diameter and Direction build a new list on every read, while MeshValues is one
 * shared list that callers can change or replace through its public setter.
 */
using System.Collections.Generic;

namespace SOLRITO.ReinforcementGrid
{
  /// <summary>
  /// Values, Items of the reinforcement grid. Contains lists with standardized values.
  /// </summary>
  class ReinforcementGridValues
  {
    /// <summary>
    /// Contains values of all standardized mesh types.
    /// </summary>
    public static List<MeshType> MeshValues { get; set; }

    /// <summary>
    /// Contains a list with all strings of mesh types.
    /// </summary>
    public static List<string> MeshTypes
    {
      // A new list is built on each read, so a caller that adds to or removes from the result
      // changes nothing for later readers. The 11 names match, in order, the MeshName of the first
      // 11 entries the static constructor adds to MeshValues. So for i from 0 to 10, index i here
      // and MeshValues[i] describe the same mesh. The remaining 57 catalogue entries, from index
      // 11 on, have no name in this list.
      get
      {
        // Each string equals a MeshName set below character for character, including the spaces
        // and the A/B suffix. Comparing a selected string with MeshName therefore finds its
        // MeshType whatever the index.
        return new List<string>{ "Q 188 A/B", "Q 257 A/B" , "Q 335 A/B" , "Q 424 A/B" , "Q 524 A/B" , "Q 636 A/B" , "R 188 A/B" , "R 257 A/B"  , "R 335 A/B" , "R 424 A/B" , "R 524 A/B"  };
      }
    }
    /// <summary>
    /// Contains a list with all diameter steps of bars.
    /// </summary>
    public static List<double> Diameter
    {
      // Returns 16 ascending values from 6 to 40, newly allocated on each read. This list stands
      // apart from the diameters given to mesh bars in the constructor, which also use values such
      // as 4.5, 5, 5.5, 7, 7.5, 8.5, 9 and 11 that do not occur here.
      get
      {   
        // Steps are uneven: 2 apart up to 22, then 25, 26, 28, 30, 32, 34 and 40. A neighbouring
        // index is therefore not a fixed increment, and stepping through by index is the only way
        // to walk the sizes in order.
        return new List<double> { 6, 8, 10, 12, 14, 16, 18, 20, 22, 25, 26, 28, 30, 32, 34, 40 };
      }
    }
    /// <summary>
    /// Contains a list with horizontal and vertical direction.
    /// </summary>
    public static List<double> Direction
    {
      // Holds exactly two angles. 0 is the Direction every bar in a vertical list receives below,
      // and 90 is the Direction of every bar in a horizontal list. The getter returns a fresh copy
      // on each read.
      get
      {
        return new List<double> { 0, 90 };
      }
    }

    /// <summary>
    /// static constructor to create all mesh values.
    /// </summary>
    #region static ReinforcementGridValues()

    
    static ReinforcementGridValues()
    { 
      // C# runs a static constructor once per application domain, before the first access to any
      // static member, so MeshValues is filled by the time any caller reads it. Entries are
      // appended in the order of the blocks below, and lookups by index depend on that order. If a
      // step here threw, the type would fail to initialize and every later access would raise
      // TypeInitializationException.
      MeshValues = new List<MeshType>();

      // These four locals hold the bar lists of the mesh being built. The first block fills the
      // lists created here. Every later block assigns four new lists before adding bars, so no two
      // MeshType entries share a list and adding to one mesh's list never alters another.
      List<SOLRITO.Contracts.IReinforcementGridMeshBar> meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      List<SOLRITO.Contracts.IReinforcementGridMeshBar> meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      // No block ever adds a bar to the horizontal edge list, so every MeshType ends with an empty
      // MeshEdgeBarsHorizontal. Only the vertical edge list receives bars, and only for the split
      // Q, R, B and W layouts.
      List<SOLRITO.Contracts.IReinforcementGridMeshBar> meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      List<SOLRITO.Contracts.IReinforcementGridMeshBar> meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Reused for every entry. Each assignment creates a new MeshType and adds it before the
      // variable is reassigned, so MeshValues holds a distinct object per block.
      MeshType meshType;

      //create mesh type "Q 188 A/B"
      for (int i = 0; i < 16; i++)
      {
        // 16 vertical bars of diameter 6. Index 0 gets Distance 0 and indices 1 to 15 get 150, so
        // the distances sum to 15 × 150 = 2250. This layout has no edge bars, so every vertical
        // bar goes into the main list.
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // 40 horizontal bars follow the same 0-then-150 pattern, summing to 39 × 150 = 5850. This
      // loop shares the counter name with the previous loop, but each for statement scopes its own
      // i, so both start at 0.
      for (int i = 0; i < 40; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Both edge lists are passed empty here. The name must stay equal to index 0 of MeshTypes
      // for the name-based and index-based lookups to agree.
      meshType = new MeshType() { MeshName = "Q 188 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Appended at index 0 of MeshValues.
      MeshValues.Add(meshType);


      //create mesh type "Q 257 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Same counts and spacing as Q 188: 16 vertical and 40 horizontal bars at 150. Only the
      // diameter changes, to 7 in both directions.
      for (int i = 0; i < 16; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 40; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Index 1 of MeshValues; edge lists are empty, as for Q 188.
      meshType = new MeshType() { MeshName = "Q 257 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Q 335 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();


      // Third plain layout: 16 + 40 bars at 150 with diameter 8. Q 188, Q 257 and Q 335 differ
      // only in diameter (6, 7, 8) and name.
      for (int i = 0; i < 16; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 40; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Index 2; last Q entry without edge bars.
      meshType = new MeshType() { MeshName = "Q 335 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Q 424 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // From here the vertical bars are split across two lists: 4 edge bars of diameter 7, then 8
      // main bars of diameter 9, then 4 more edge bars of diameter 7. Only the first edge bar gets
      // Distance 0. Across both lists that gives 16 vertical bars with distances 0 + 15 × 150 =
      // 2250, the same total as Q 335.
      for (int i = 0; i < 4; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 8; i++)
      {
        // Unlike the plain layouts, index 0 is not set to 0 here: all 8 main bars get 150. Summing
        // meshBarsVertical alone therefore gives 8 × 150 = 1200 rather than 7 × 150.
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 4; i++)
      {
        // This second group is appended to the same edge list as the first, so that list ends with
        // 8 entries. Entries 0 to 3 were built before the main bars and entries 4 to 7 after them;
        // the list itself does not record that split.
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 40; i++)
      {
        // 40 horizontal bars of diameter 9 at 150, with no horizontal edge bars.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // The edge properties appear in the other order from the plain layouts. Object initializers
      // assign by property name, so the order has no effect.
      meshType = new MeshType() { MeshName = "Q 424 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);


      //create mesh type "Q 524 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Same structure as Q 424, with 4 + 8 + 4 vertical bars and 40 horizontal bars. The main and
      // horizontal diameter rises from 9 to 10, while the edge bars stay at 7.
      for (int i = 0; i < 4; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 8; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 4; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 40; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Index 4 of MeshValues, matching "Q 524 A/B" at index 4 of MeshTypes.
      meshType = new MeshType() { MeshName = "Q 524 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);


      //create mesh type "Q 636 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical   = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Denser vertical layout with spacing 100 instead of 150. The first group gives 4 edge bars
      // with distances 0, 100, 100 and 100.
      for (int i = 0; i < 4; i++)
      {  
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 100 });
      }
      for (int i = 0; i < 16; i++)
      {
        // 16 main bars of diameter 9, twice the 8 of Q 424 and Q 524. All of them take 100 and
        // none starts at 0.
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = 100 });
      }
      for (int i = 0; i < 4; i++)
      {
        // Closing edge group. Across both lists there are 4 + 16 + 4 = 24 vertical bars, and the
        // distances sum to 23 × 100 = 2300.
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 100 });
      }
      for (int i = 0; i < 48; i++)
      {
        // 48 horizontal bars of diameter 10 at 125, summing to 47 × 125 = 5875. No other entry
        // uses a horizontal spacing of 125.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 125 });
      }
      // Index 5; last of the Q entries.
      meshType = new MeshType() { MeshName = "Q 636 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);


      //create mesh type "R 188 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // R layouts keep 16 vertical bars at 150 and have no edge bars, like Q 188.
      for (int i = 0; i < 16; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 24; i++)
      {
        // Only 24 horizontal bars, spaced 250, summing to 23 × 250 = 5750. The 40-bar Q layouts
        // sum to 5850.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 250 });
      }
      meshType = new MeshType() { MeshName = "R 188 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 6, matching "R 188 A/B" at index 6 of MeshTypes.
      MeshValues.Add(meshType);


      //create mesh type "R 257 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // The vertical diameter rises to 7 while the horizontal bars below stay at 6. In the R
      // entries the two directions change independently.
      for (int i = 0; i < 16; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 24; i++)
      {
        // Same 24 horizontal bars of diameter 6 at 250 as R 188.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 250 });
      }
      meshType = new MeshType() { MeshName = "R 257 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "R 335 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();


      // Vertical diameter 8; the horizontal bars are still 24 of diameter 6 at 250.
      for (int i = 0; i < 16; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 24; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 250 });
      }
      meshType = new MeshType() { MeshName = "R 335 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "R 424 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Split layout with 2 edge bars on each side instead of 4. There are 2 + 12 + 2 = 16
      // vertical bars of diameters 8, 9 and 8, with distances 0 + 15 × 150 = 2250. The edge list
      // ends with 4 entries.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // All 12 main bars take 150, since the zero belongs to the first edge bar.
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = 150 });
      }
      // Closing pair, appended to the same edge list as the opening pair.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 24; i++)
      {
        // Horizontal diameter moves up to 8 for R 424 and R 524, still 24 bars at 250.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 250 });
      }
      meshType = new MeshType() { MeshName = "R 424 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "R 524 A/B"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        // As R 424, but the main vertical diameter is 10 instead of 9. Edge and horizontal bars
        // stay at 8.
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 24; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 250 });
      }
      // Last entry named in MeshTypes, at index 10. Entries added after this point can be found
      // only by MeshName or by an index from 11 up.
      meshType = new MeshType() { MeshName = "R 524 A/B", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 188.48"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // B layouts use a new spacing pattern. The opening edge pair gets 0 and 50, the 12 main bars
      // get 200 for the first and 150 for the rest, and the closing pair gets 200 and 50. Summed
      // in build order that is 50 + (200 + 11 × 150) + 250 = 2150 over 16 vertical bars.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        // As in every B and W entry, the ternary gives index 0 the value 200 instead of 0. Summing
        // only the main list gives 200 + 11 × 150 = 1850.
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        // The ternary puts 200 on the first bar of the closing pair and 50 on the second, the
        // reverse of the opening pair's order.
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 32; i++)
      {
        // 32 horizontal bars of diameter 6 at 150, summing to 31 × 150 = 4650.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 188.48", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      // Index 11; first of the five entries with 32 horizontal bars.
      MeshValues.Add(meshType);


      //create mesh type "B 257.48"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Same counts and distances as B 188.48. Main and horizontal bars have diameter 7, edge bars
      // 6.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 32; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Index 12 of MeshValues.
      meshType = new MeshType() { MeshName = "B 257.48", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 335.48"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 8, edge bars still 6; 32 horizontal bars.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 32; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 335.48", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 424.48"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 9. Counts and distances are unchanged from the preceding B
      // entries.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 32; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 424.48", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 524.48"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Edge bars go from 6 to 7 here. Among B entries, the edge diameter is above 6 only where
      // the main diameter is 10 or more (10 and 11 give 7, 12 gives 8).
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        // Main diameter 10, with the same 200-then-150 distances.
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 32; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 524.48", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      // Index 15; last of the 32-bar B entries.
      MeshValues.Add(meshType);

      //create mesh type "B 188.54"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // First of the five entries with 36 horizontal bars. The vertical lists repeat the 2 + 12 +
      // 2 pattern with distances 0/50, 200/150 and 200/50.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 36; i++)
      {
        // 36 horizontal bars of diameter 6, summing to 35 × 150 = 5250. The vertical part is
        // identical to B 188.48.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 188.54", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      // Index 16 of MeshValues.
      MeshValues.Add(meshType);


      //create mesh type "B 257.54"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Edge bars 6, main and horizontal bars 7, 36 horizontal bars.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 36; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 257.54", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);


      //create mesh type "B 335.54"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 8, same distances and counts as B 257.54.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 36; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 335.54", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 424.54"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 9, edge bars still 6.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 36; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 424.54", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 524.54"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main diameter 10 raises the edge bars to 7, as in B 524.48; 36 horizontal bars.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 36; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 524.54", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 188.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // First of seven entries with 42 horizontal bars. The vertical part matches B 188.48 and B
      // 188.54.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        // 42 horizontal bars at 150, summing to 41 × 150 = 6150, the largest horizontal total
        // among B entries.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 188.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);


      //create mesh type "B 257.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 7, edge bars 6, 42 horizontal bars.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 257.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 335.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 8.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 335.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 424.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 9, edge bars 6.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 424.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 524.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Main and horizontal diameter 10, edge bars 7.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 524.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 634.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      // Main and horizontal diameter 11 with edge bars 7. Eleven is not among the values returned
      // by Diameter.
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 11, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 11, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 634.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 754.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Largest B layout: edge bars 8, main and horizontal bars 12, with the usual 2 + 12 + 2
      // vertical bars.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 12, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 42; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 12, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Index 27; last of the 42-bar B entries.
      meshType = new MeshType() { MeshName = "B 754.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 257.39"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Two final B entries with only 26 horizontal bars. Their vertical part matches the other B
      // entries.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 26; i++)
      {
        // 26 horizontal bars of diameter 7, summing to 25 × 150 = 3750.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 257.39", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "B 335.39"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      // Same as B 257.39 but with diameter 8 for the main and horizontal bars.
      for (int i = 0; i < 26; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "B 335.39", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      // Index 29; last B entry.
      MeshValues.Add(meshType);

      //create mesh type "W 257.25"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // W entries keep the B vertical pattern, 2 + 12 + 2 bars with distances 0/50, 200/150 and
      // 200/50, and edge bars of 6.
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 15; i++)
      {
        // In every W entry the horizontal diameter is one higher than the main vertical one, here
        // 8 against 7. This entry has just 15 horizontal bars, summing to 14 × 150 = 2100.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "W 257.25", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      // Index 30 of MeshValues.
      MeshValues.Add(meshType);

      //create mesh type "W 335.25"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 15; i++)
      {
        // Horizontal 9 against main vertical 8, still 15 bars.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "W 335.25", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "W 257.27"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 16; i++)
      {
        // 16 horizontal bars, summing to 15 × 150 = 2250.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "W 257.27", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "W 335.27"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 16; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "W 335.27", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "W 257.32"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        // The bar lists built in this block have the same counts, diameters and distances as W
        // 257.27; only MeshName differs.
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 16; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      // Index 34 of MeshValues.
      meshType = new MeshType() { MeshName = "W 257.32", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "W 335.32"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        // Vertical and horizontal lists match W 335.27 (main 8, horizontal 9, 16 horizontal bars).
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      for (int i = 0; i < 16; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "W 335.32", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      MeshValues.Add(meshType);

      //create mesh type "W 424.32"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 50 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = i == 0 ? 200 : 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshEdgeBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 200 : 50 });
      }
      // Main vertical 9 and horizontal 10 with 16 horizontal bars, the heaviest W entry.
      for (int i = 0; i < 16; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "W 424.32", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsVertical = meshEdgeBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal };
      // Index 36; last W entry.
      MeshValues.Add(meshType);

      //create mesh type "K 131"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // K entries have no edge bars. There are 33 vertical bars at 150 (32 × 150 = 4800) with
      // diameter 5, which the Diameter list does not contain.
      for (int i = 0; i < 33; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        // 14 horizontal bars of diameter 5, summing to 13 × 150 = 1950.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 5, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "K 131", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 37 of MeshValues.
      MeshValues.Add(meshType);

      //create mesh type "K 188"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Same counts and spacing as K 131, with diameter 6.
      for (int i = 0; i < 33; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "K 188", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "K 335"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Diameter 8. Entries are not sorted by name: K 196 and K 283 are added after this one.
      for (int i = 0; i < 33; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "K 335", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "K 196"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Spacing drops to 100 and counts rise: 50 vertical bars, summing to 49 × 100 = 4900.
      for (int i = 0; i < 50; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5, Direction = 0, Distance = i == 0 ? 0 : 100 });
      }
      for (int i = 0; i < 20; i++)
      {
        // 20 horizontal bars at 100, summing to 19 × 100 = 1900.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 5, Direction = 90, Distance = i == 0 ? 0 : 100 });
      }
      meshType = new MeshType() { MeshName = "K 196", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 40 of MeshValues.
      MeshValues.Add(meshType);

      //create mesh type "K 283"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Same as K 196 with diameter 6.
      for (int i = 0; i < 50; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 100 });
      }
      for (int i = 0; i < 20; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 6, Direction = 90, Distance = i == 0 ? 0 : 100 });
      }
      meshType = new MeshType() { MeshName = "K 283", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z248,5-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Z entries put their outer bars in the main vertical list, not the edge list. This loop
      // adds 2 bars of diameter 4.5, the first with Distance 0.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 4.5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        // 29 middle bars of diameter 6, each at 150, continuing the run started by the first pair.
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        // Closing pair of 4.5. The main list now holds 33 bars with distances 0 + 32 × 150 = 4800,
        // while MeshEdgeBarsVertical stays empty. The outer bars differ from the others only by
        // diameter and position.
        meshBarsVertical.Add(new MeshBar() { Diameter = 4.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        // 13 horizontal bars of diameter 7, summing to 12 × 150 = 1800.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z248,5-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 42; first of the 16 Z entries.
      MeshValues.Add(meshType);

      //create mesh type "Z248,6-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 4.5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // Same as Z248,5-S except for 36 middle bars, giving 40 vertical bars and 39 × 150 = 5850.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 4.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z248,6-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z348,5-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer bars 5.5, middle bars 7, horizontal bars 8, with 33 vertical bars.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5.5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        // 13 horizontal bars of diameter 8 at 150.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z348,5-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z348,6-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5.5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // Same diameters as Z348,5-S with 36 middle bars, 40 vertical bars in all.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z348,6-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z442,5-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer 6, middle 8, horizontal 9, with 33 vertical bars.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z442,5-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z442,6-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // As Z442,5-S with 36 middle bars.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z442,6-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z558,5-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer 7.5, middle 8.5, horizontal 10; neither 7.5 nor 8.5 is in the Diameter list.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7.5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        // 29 middle bars at 150; the main list ends at 33 bars.
        meshBarsVertical.Add(new MeshBar() { Diameter = 8.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z558,5-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z558,6-S"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7.5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // As Z558,5-S with 36 middle bars, 40 vertical bars.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7.5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z558,6-S", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z248,5"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // The second Z group has the same counts and spacing as the first but different diameters.
      // Here outer bars are 5 and middle bars 7, against 4.5 and 6 in Z248,5-S. The horizontal
      // bars are 7 in both.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z248,5", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 50 of MeshValues.
      MeshValues.Add(meshType);

      //create mesh type "Z248,6"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // As Z248,5 with 36 middle bars, 40 vertical bars.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 5, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 7, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z248,6", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z348,5"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer 6, middle 8, horizontal 8, against 5.5, 7 and 8 in Z348,5-S.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z348,5", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z348,6"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // As Z348,5 with 36 middle bars.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z348,6", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z442,5"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer 7, middle 9, horizontal 9, against 6, 8 and 9 in Z442,5-S.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z442,5", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z442,6"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // As Z442,5 with 36 middle bars.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 9, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 7, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 9, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z442,6", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z558,5"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer 8, middle 10, horizontal 10, against 7.5, 8.5 and 10 in Z558,5-S.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 29; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z558,5", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "Z558,6"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // As Z558,5 with 36 middle bars, 40 vertical bars.
      for (int i = 0; i < 36; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 13; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "Z558,6", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 57; last Z entry.
      MeshValues.Add(meshType);

      //create mesh type "HX 257.51"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // HX entries follow the Z structure, with outer pairs in the main list and empty edge lists,
      // and use 30 or 38 middle bars. Here the outer bars are 6 and the middle 30 bars 8, so 2 +
      // 30 + 2 = 34 bars with 33 × 150 = 4950.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 30; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 11; i++)
      {
        // 11 horizontal bars at 185, summing to 10 × 185 = 1850.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 185 });
      }
      meshType = new MeshType() { MeshName = "HX 257.51", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 58 of MeshValues.
      MeshValues.Add(meshType);

      //create mesh type "HX 257.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // 38 middle bars give 2 + 38 + 2 = 42 vertical bars, summing to 41 × 150 = 6150.
      for (int i = 0; i < 38; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 6, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 11; i++)
      {
        // Spacing 187 here gives 10 × 187 = 1870 over 11 horizontal bars. HX 257.51 and the HX 424
        // entries use 185.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 187 });
      }
      meshType = new MeshType() { MeshName = "HX 257.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HX 335.51"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // All three vertical loops use diameter 8, so the outer pairs look like the middle bars;
      // there are 34 bars in all.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 30; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        // 14 horizontal bars at 150, summing to 13 × 150 = 1950.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "HX 335.51", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HX 335.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // 42 vertical bars of diameter 8 and 14 horizontal bars at 150.
      for (int i = 0; i < 38; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "HX 335.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HX 424.51"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Outer bars 8 and middle bars 10, with 34 vertical bars.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 30; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 11; i++)
      {
        // 11 horizontal bars of diameter 10 at 185, summing to 1850.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 185 });
      }
      meshType = new MeshType() { MeshName = "HX 424.51", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HX 424.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      // 38 middle bars of diameter 10 between outer pairs of 8, 42 vertical bars in all.
      for (int i = 0; i < 38; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 11; i++)
      {
        // Same 11 horizontal bars at 185 as HX 424.51.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 185 });
      }
      meshType = new MeshType() { MeshName = "HX 424.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HX 523.51"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      for (int i = 0; i < 2; i++)
      {
        // All vertical bars have diameter 10. There are 2 + 30 + 2 = 34, summing to 4950.
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 30; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 11; i++)
      {
        // Horizontal bars: 11 of diameter 10 at 150, summing to 10 × 150 = 1500.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "HX 523.51", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Index 64 of MeshValues.
      MeshValues.Add(meshType);

      //create mesh type "HX 523.63"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // 42 vertical bars of diameter 10, summing to 41 × 150 = 6150.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 38; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 10, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        // 14 horizontal bars at 150, summing to 1950.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 10, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "HX 523.63", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HP 335"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // 2 + 12 + 2 = 16 vertical bars, all of diameter 8 and all in the main list, summing to 15 ×
      // 150 = 2250.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 12; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        // 14 horizontal bars of diameter 8 at 150.
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "HP 335", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      MeshValues.Add(meshType);

      //create mesh type "HW 335"
      meshBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsHorizontal = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();
      meshEdgeBarsVertical = new List<SOLRITO.Contracts.IReinforcementGridMeshBar>();

      // Same loop structure as HP 335 with diameter 8 throughout.
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = i == 0 ? 0 : 150 });
      }
      for (int i = 0; i < 17; i++)
      {
        // 17 middle bars give 2 + 17 + 2 = 21 vertical bars, summing to 20 × 150 = 3000.
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 2; i++)
      {
        meshBarsVertical.Add(new MeshBar() { Diameter = 8, Direction = 0, Distance = 150 });
      }
      for (int i = 0; i < 14; i++)
      {
        meshBarsHorizontal.Add(new MeshBar() { Diameter = 8, Direction = 90, Distance = i == 0 ? 0 : 150 });
      }
      meshType = new MeshType() { MeshName = "HW 335", MeshBarsHorizontal = meshBarsHorizontal, MeshBarsVertical = meshBarsVertical, MeshEdgeBarsHorizontal = meshEdgeBarsHorizontal, MeshEdgeBarsVertical = meshEdgeBarsVertical };
      // Final entry: MeshValues now holds 68 meshes, with HW 335 at index 67.
      MeshValues.Add(meshType);
    }
    #endregion
  }
}
