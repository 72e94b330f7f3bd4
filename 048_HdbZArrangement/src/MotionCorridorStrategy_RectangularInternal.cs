/*
 * Builds one closed ring of motion corridors all the way around a rectangular column with no edge
 * lines, so nothing is trimmed and every piece is always added. CreateMotionCorridorsOnColumn
 * chains eight pieces in order of rising arc angle, alternating corner arcs of radius r with runs
 * offset r from each face. CreateMotionCorridors gives the same loop with square corners as four
 * straight runs, each starting where the previous one ended.
 */
using SOLRITO.Contracts;
using SOLRITO.Perimeter.Contracs;
using SellaVia.Math;
using HdbZ.Contracts;

namespace HdbZ.Arrangement
{
    class MotionCorridorStrategy_RectangularInternal : MotionCorridorStrategy_Base
    {
        #region - Constructor -
        public MotionCorridorStrategy_RectangularInternal() : base()
        { }
        #endregion - Constructor -
        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridorsOnColumn(IPerimeterModel model, int ringNumber = 1)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();//对应第ringNumber圈运动走廊 
            double r;
            // Each arc is centered on a column corner and each run is offset r from a face, so arc
            // ends meet run ends. For example, the first arc ends at (Width/2, Height/2 + r),
            // where the top run begins.
            r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;

           
            
            RotateCorridor rotateCorridor = new 
            RotateCorridor(new Vector2D(model.ColumnBounds.Width / 2, model.ColumnBounds.Height / 2), r, 0,90);
            MotionCorridors.CorridorList.Add(rotateCorridor);

            Vector2D pointLd = new Vector2D(model.ColumnBounds.Width / 2, model.ColumnBounds.Height / 2 + r); 
            Vector2D pointLu = new Vector2D(-model.ColumnBounds.Width / 2, model.ColumnBounds.Height / 2 + r);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, pointLu));

            rotateCorridor = new RotateCorridor(new Vector2D(-model.ColumnBounds.Width / 2, model.ColumnBounds.Height / 2), r, 90, 180);
            MotionCorridors.CorridorList.Add(rotateCorridor);

            pointLd = new Vector2D(-model.ColumnBounds.Width / 2 - r, model.ColumnBounds.Height / 2); 
            pointLu = new Vector2D(-model.ColumnBounds.Width / 2 - r,-model.ColumnBounds.Height / 2);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, pointLu));

            rotateCorridor = new RotateCorridor(new Vector2D(-model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2), r, 180, 270);
            MotionCorridors.CorridorList.Add(rotateCorridor);

            pointLd = new Vector2D(-model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2 - r); 
            pointLu = new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2 - r);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, pointLu));

            rotateCorridor = new RotateCorridor(new Vector2D(model.ColumnBounds.Width / 2, -model.ColumnBounds.Height / 2), r, 270, 360);
            MotionCorridors.CorridorList.Add(rotateCorridor);
            

            pointLd = new Vector2D(model.ColumnBounds.Width / 2 + r,-model.ColumnBounds.Height / 2); 
            pointLu = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, pointLu));
            return MotionCorridors;
        }


        public override IMotionCorridors<IHDBZPosition> CreateMotionCorridors(
            IPerimeterModel model, int ringNumber)
        {
            MotionCorridors MotionCorridors = new MotionCorridors();//对应第ringNumber圈运动走廊

            double r;
            // Corners are offset by r on both axes. With Width 40, Height 60 and r 6 the loop
            // visits (26, 36), (-26, 36), (-26, -36) and (26, -36).
            r = (0.3 + 0.5 * (ringNumber - 1)) * model.dm;
            Vector2D pointLd, pointLu, pointld;

            pointLd = new Vector2D(model.ColumnBounds.Width / 2 + r, model.ColumnBounds.Height / 2 + r); 
            pointLu = new Vector2D(-model.ColumnBounds.Width / 2 - r, model.ColumnBounds.Height / 2 + r);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointLd, pointLu));

            // The next run starts at the previous run's end point, and both corridors get the same
            // Vector2D instance.
            pointld = pointLu;
            pointLu = new Vector2D(-model.ColumnBounds.Width / 2 - r, -model.ColumnBounds.Height / 2 - r);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointld, pointLu));

            pointld = pointLu;
            pointLu = new Vector2D(model.ColumnBounds.Width / 2 + r, -model.ColumnBounds.Height / 2 - r);
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointld, pointLu));

            pointld = pointLu;
            // The fourth run ends at the first run's StartVec, which closes the loop. This reads
            // index 0, so it depends on the top run having been added first.
            pointLu = MotionCorridors.CorridorList[0].StartVec;
            MotionCorridors.CorridorList.Add(new TranslateCorridor(pointld, pointLu));
            return MotionCorridors;
        }
    }
}
