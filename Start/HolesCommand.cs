/*
 * Reads a DSTV piece file and prints one line per hole. It then opens a window with a list of
 * names on the left and a property grid showing whichever item is selected. The names and items
 * lists are kept index-aligned: every add or insert on one is matched on the other, because the
 * list box index picks the grid object. Two header sheets go at the front. A hole group and a
 * create-holes view are appended only when the piece has at least one hole.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AC.DSTV;
using TALLENEX.Applications.Cam;
using TALLENEX.Applications.Cam.Controls;
using TALLENEX.Applications.Cam.Drawing;
using TALLENEX.DstvReader;

namespace Start
{
    /// <summary>
    /// holes PIECE.nc1: lists the piece's holes, then shows its header sheets, holes, a hole group and
    /// the create-holes object in a property window.
    /// </summary>
    static class HolesCommand
    {
        public static int Run(string[] args)
        {
            if (args.Length != 1)
            {
                Console.Error.WriteLine("usage: Start.exe holes PIECE.nc1");
                return 2;
            }
            DstvData data;
            try
            {
                // Every exception from reading is caught here, not only I/O ones, and reported
                // with exit code 1.
                data = DstvFileReader.Read(args[0]);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("holes: cannot read {0}: {1}", args[0], e.Message);
                return 1;
            }

            PieceView piece = new PieceView(data);
            List<HoleView> holes = piece.Holes;
            var names = new List<string>();
            var items = new List<object>();
            for (int i = 0; i < holes.Count; i++)
            {
                HoleView hole = holes[i];
                // Holes are numbered from 1 in the text. The size and position values are cast to
                // double so they format as plain numbers.
                string text = string.Format("Hole {0}: {1} {2} d={3} at ({4}, {5}) bounds {6}{7}", i + 1, hole.Face, hole.HoleType,
                    (double)hole.Diameter, (double)hole.PositionX, (double)hole.PositionY, hole.GetBoundingRectangle(), hole.IsClashing() ? " clashing" : "");
                Console.WriteLine(text);
                names.Add(text);
                items.Add(hole);
            }

            DstvHeader header = data.Header;
            var dstvSheet = new DstvProperties
            {
                Shape = header.ProfileName, Depth = header.ProfileHeight, Width = header.FlangeWidth,
                FlangeThickness = header.FlangeThickness, WebThickness = header.WebThickness, RootRadius = header.RootRadius,
                OrderIdentification = header.OrderNumber, DrawingIdentification = header.DrawingNumber,
                PhaseIdentification = header.PhaseNumber, PieceIdentification = header.PieceNumber,
                SteelQuality = header.SteelQuality, QuantityOfPieces = header.Quantity,
                SkewCutAngleWebStart = header.WebStartMitre, SkewCutAngleWebEnd = header.WebEndMitre,
                SkewCutAngleFlangeStart = header.FlangeStartMitre, SkewCutAngleFlangeEnd = header.FlangeEndMitre
            };
            var camSheet = new CamProperties
            {
                Shape = header.ProfileName, Depth = header.ProfileHeight, Width = header.FlangeWidth,
                FlangeThickness = header.FlangeThickness, WebThickness = header.WebThickness, RootRadius = header.RootRadius,
                Quantity = header.Quantity, Grade = header.SteelQuality, Mark = header.PieceNumber, UserAttributes = new string[0],
                SkewCutAngleWebStart = header.WebStartMitre, SkewCutAngleWebEnd = header.WebEndMitre,
                SkewCutAngleFlangeStart = header.FlangeStartMitre, SkewCutAngleFlangeEnd = header.FlangeEndMitre
            };
            // Both inserts go at index 0 in the same order, which shifts the holes to indices 2
            // through n+1 in both lists and keeps them aligned.
            names.InsertRange(0, new[] { "DSTV header", "CAM header" });
            items.InsertRange(0, new object[] { dstvSheet, camSheet });
            if (holes.Count > 0)
            {
                // The group is built around the first hole, and at most the first two holes get
                // this group. With one hole, only that hole is assigned.
                var group = new HoleViewGroup(piece, holes[0]);
                for (int i = 0; i < holes.Count && i < 2; i++)
                    holes[i].Group = group;
                names.Add("Hole group");
                items.Add(group);
                names.Add("Create holes");
                items.Add(new CreateHoleView(new CamControl(piece), holes[0]));
            }

            var grid = new PropertyGrid { Dock = DockStyle.Fill, PropertySort = PropertySort.Categorized };
            var list = new ListBox { Dock = DockStyle.Left, Width = 520 };
            list.Items.AddRange(names.ToArray());
            // The handler indexes items by the list's selected index, so it depends on the two
            // lists staying parallel.
            list.SelectedIndexChanged += (sender, e) => grid.SelectedObject = items[list.SelectedIndex];
            var form = new Form { Text = "holes " + args[0], Width = 1000, Height = 600 };
            form.Controls.Add(grid);
            form.Controls.Add(list);
            // Index 2 is the first hole when there are holes, otherwise index 0 is the DSTV
            // header. Setting the index raises the handler, so the grid is filled before the
            // window opens.
            list.SelectedIndex = holes.Count > 0 ? 2 : 0;
            // This call blocks until the window is closed, and only then does the command return
            // 0.
            Application.Run(form);
            return 0;
        }
    }
}
