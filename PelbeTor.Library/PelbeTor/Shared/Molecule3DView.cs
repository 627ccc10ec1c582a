/*
 * Shows a molecule as shaded spheres for atoms and cylinders for bonds inside a WPF Viewport3D,
 * which the user turns and zooms by mouse drag, wheel, arrow and plus/minus keys, or buttons.
 * SetModel checks the input, centres the coordinates, builds one frozen model group and records a
 * bounding radius. Every view change goes through ResetView, RotateBy or ZoomBy. These adjust yaw,
 * pitch and zoom and then call UpdateState, which refits the camera and rotation and rewrites the
 * status, state and automation texts. Clear and SetLanguage can be called at any time and both end
 * by refreshing that state.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace PelbeTor.Shared
{
    // Native WPF 3D viewer for computed molecular geometry. No browser, ActiveX,
    // image, or WebGL dependency.
    public sealed class Molecule3DView : UserControl
    {
        /// <summary>
        /// Built once per type and frozen, so every atom and bond instance reuses these two meshes.
        /// </summary>
        private static readonly MeshGeometry3D Sphere = MakeSphere();
        private static readonly MeshGeometry3D Cylinder = MakeCylinder();
        /// <summary>
        /// Hit testing is off so that mouse input reaches the surrounding surface and not the 3D
        /// content.
        /// </summary>
        private readonly Viewport3D viewport = new Viewport3D { IsHitTestVisible = false, ClipToBounds = true };
        private readonly OrthographicCamera camera = new OrthographicCamera();
        private readonly ModelVisual3D molecule = new ModelVisual3D();
        // Mouse and keyboard input is handled by the bordered host of the viewport.
        private readonly InputSurface surface = new InputSurface
        {
            Focusable = true,
            Background = Brushes.White,
            Height = 165,
            Cursor = Cursors.Hand
        };
        private readonly TextBlock status = new TextBlock { TextWrapping = TextWrapping.Wrap };
        private readonly TextBlock state = new TextBlock { TextWrapping = TextWrapping.Wrap };
        private readonly TextBlock instructions = new TextBlock { TextWrapping = TextWrapping.Wrap };
        private readonly Button zoomIn = new Button { Content = "+" };
        private readonly Button zoomOut = new Button { Content = "−" };
        private readonly Button reset = new Button();
        /// <summary>
        /// The molecule's RotateTransform3D keeps a reference to this rotation, so UpdateCamera
        /// only has to replace its Quaternion.
        /// </summary>
        private readonly QuaternionRotation3D orientation = new QuaternionRotation3D();
        private string canonical = "";
        private string method = "";
        /// <summary>
        /// Yaw and pitch are in degrees, zoom is a factor clamped to 0.35–4, and radius is the
        /// model's bounding radius in model units (1 when empty).
        /// </summary>
        private double yaw, pitch, zoom = 1, radius = 1;
        private int atomCount, bondCount;
        /// <summary>
        /// Last mouse position during a drag, used to turn each move into a delta.
        /// </summary>
        private Point last;
        private bool spanish;

        public Molecule3DView()
        {
            var panel = new StackPanel();
            Content = panel;
            var lights = new Model3DGroup();
            lights.Children.Add(new AmbientLight(Color.FromRgb(115, 115, 115)));
            lights.Children.Add(new DirectionalLight(Colors.White, new Vector3D(-0.5, -0.7, -1)));
            lights.Freeze();
            viewport.Camera = camera;
            viewport.Children.Add(new ModelVisual3D { Content = lights });
            viewport.Children.Add(molecule);
            // The interactive rotation is applied to the whole model.
            molecule.Transform = new RotateTransform3D(orientation);
            surface.Child = viewport;
            panel.Children.Add(surface);
            var controls = new WrapPanel { Margin = new Thickness(0, 3, 0, 2) };
            foreach (var b in new[] { zoomOut, zoomIn, reset })
            { b.MinWidth = 27; b.Padding = new Thickness(5, 1, 5, 1); b.Margin = new Thickness(0, 0, 3, 0); controls.Children.Add(b); }
            panel.Children.Add(controls);
            panel.Children.Add(state);
            panel.Children.Add(status);
            panel.Children.Add(instructions);
            Identify(surface, "Molecule3DCanvas"); Identify(state, "Molecule3DState"); Identify(status, "Molecule3DStatus");
            Identify(zoomIn, "Molecule3DZoomIn"); Identify(zoomOut, "Molecule3DZoomOut"); Identify(reset, "Molecule3DReset");
            zoomIn.Click += (s, e) => ZoomBy(1.25);
            zoomOut.Click += (s, e) => ZoomBy(0.8);
            reset.Click += (s, e) => ResetView();
            surface.SizeChanged += (s, e) => UpdateCamera();
            // Dragging starts only when a model is shown. Capturing the mouse keeps moves outside
            // the surface reaching the MouseMove handler.
            surface.MouseLeftButtonDown += (s, e) => { if (atomCount == 0) return; surface.Focus(); last = e.GetPosition(surface); surface.CaptureMouse(); e.Handled = true; };
            // Each pixel of drag turns the model 0.7°; for example, a 20 px move to the right adds
            // 14° of yaw.
            surface.MouseMove += (s, e) => { if (!surface.IsMouseCaptured) return; var p = e.GetPosition(surface); var d = p - last; last = p; RotateBy(d.X * .7, d.Y * .7); };
            surface.MouseLeftButtonUp += (s, e) => { if (surface.IsMouseCaptured) { surface.ReleaseMouseCapture(); e.Handled = true; } };
            // Each wheel notch (Delta 120) multiplies zoom by 1.18. Two notches back (−240) give
            // 1/1.18² ≈ 0.72.
            surface.MouseWheel += (s, e) => { if (atomCount == 0) return; ZoomBy(Math.Pow(1.18, e.Delta / 120.0)); e.Handled = true; };
            // Unlisted keys return before Handled is set, so they still reach other handlers.
            surface.KeyDown += (s, e) => { if (atomCount == 0) return; switch (e.Key) { case Key.Left: RotateBy(-15, 0); break; case Key.Right: RotateBy(15, 0); break; case Key.Up: RotateBy(0, -15); break; case Key.Down: RotateBy(0, 15); break; case Key.Add: case Key.OemPlus: ZoomBy(1.25); break; case Key.Subtract: case Key.OemMinus: ZoomBy(.8); break; case Key.Home: ResetView(); break; default: return; } e.Handled = true; };
            // Clear already refreshed the state once; SetLanguage sets the button and instruction
            // texts and refreshes the state again.
            Clear(); SetLanguage(false);
        }

        /// <summary>
        /// The same string serves as the element Name and the UI Automation id.
        /// </summary>
        private static void Identify(FrameworkElement e, String name) { e.Name = name; AutomationProperties.SetAutomationId(e, name); }
        private String T(String es, String en) { return spanish ? es : en; }

        public void SetLanguage(Boolean isSpanish)
        {
            spanish = isSpanish;
            reset.Content = T("Restablecer", "Reset");
            AutomationProperties.SetName(zoomIn, T("Acercar", "Zoom in"));
            AutomationProperties.SetName(zoomOut, T("Alejar", "Zoom out"));
            AutomationProperties.SetName(surface, T("Modelo molecular 3D", "3D molecular model"));
            instructions.Text = T("Arrastra o usa las flechas para girar. Usa la rueda o +/− para ampliar.", "Drag or use the arrow keys to rotate. Use the wheel or +/− to zoom.");
            UpdateState();
        }

        public void Clear()
        {
            if (surface.IsMouseCaptured) surface.ReleaseMouseCapture();
            // Radius returns to 1 so the camera keeps a finite size while no model is shown.
            molecule.Content = null; canonical = ""; method = ""; atomCount = bondCount = 0; radius = 1; ResetView();
        }

        public void SetModel(String canonicalSmiles, String sourceMethod, Molecule3DAtom[] atoms, Molecule3DBond[] bonds)
        {
            // Clearing first means a rejected model leaves an empty view, not the previous
            // molecule.
            Clear();
            // Bonds may be an empty array but not null. Every bond must join two distinct in-range
            // atoms and have a finite positive order.
            if (String.IsNullOrWhiteSpace(canonicalSmiles) || String.IsNullOrWhiteSpace(sourceMethod) || atoms == null || atoms.Length == 0 || bonds == null ||
                atoms.Any(a => a == null || String.IsNullOrWhiteSpace(a.Element) || !Finite(a.X) || !Finite(a.Y) || !Finite(a.Z)) ||
                bonds.Any(b => b == null || b.A < 0 || b.B < 0 || b.A >= atoms.Length || b.B >= atoms.Length || b.A == b.B || !Finite(b.Order) || b.Order <= 0))
                throw new ArgumentException("Invalid 3D molecular geometry.");
            // Uses the bounding-box centre, not the mean position; x values from −1 to 3 give a
            // centre x of 1.
            var c = new Vector3D((atoms.Min(a => a.X) + atoms.Max(a => a.X)) / 2, (atoms.Min(a => a.Y) + atoms.Max(a => a.Y)) / 2, (atoms.Min(a => a.Z) + atoms.Max(a => a.Z)) / 2);
            var p = atoms.Select(a => new Point3D(a.X, a.Y, a.Z) - c).ToArray();
            var group = new Model3DGroup();
            var materials = new Dictionary<String, Material>(StringComparer.Ordinal);
            // One material is made per distinct element string. The lookup is ordinal, so "Cl" and
            // "CL" get separate entries, and the second falls to the default colour.
            foreach (var a in atoms) if (!materials.ContainsKey(a.Element)) materials.Add(a.Element, MaterialFor(a.Element));
            for (int i = 0; i < atoms.Length; i++)
            {
                // Hydrogen gets a smaller sphere. The unit sphere is scaled first and then moved
                // to the centred position.
                double r = atoms[i].Element == "H" ? 0.23 : 0.36;
                var m = Matrix3D.Identity; m.Scale(new Vector3D(r, r, r)); m.Translate((Vector3D)p[i]);
                group.Children.Add(Shape(Sphere, materials[atoms[i].Element], m));
            }
            foreach (var b in bonds)
            {
                var a=p[b.A]; var bb=p[b.B]; var direction=bb-a;
                // A bond whose ends coincide throws here. The counts and strings are set only
                // after all bonds are built, so the view stays empty.
                if (direction.Length<.000001) throw new ArgumentException("Coincident bonded atoms.");
                direction.Normalize();
                // The helper axis is Y unless the bond is nearly parallel to Y (|y| ≥ 0.85), in
                // which case X is used, so the cross product never collapses to zero.
                var normal=Vector3D.CrossProduct(direction,Math.Abs(direction.Y)<.85?new Vector3D(0,1,0):new Vector3D(1,0,0)); normal.Normalize();
                // Any order within 0.05 of 1.5 counts as aromatic and is drawn as two lines.
                bool aromatic=Math.Abs(b.Order-1.5)<.05;
                // Other orders are rounded and clamped to 1–3: 0.3 → 1, 2.4 → 2, 5 → 3.
                int copies=aromatic?2:Math.Max(1,Math.Min(3,(int)Math.Round(b.Order)));
                for(int k=0;k<copies;k++){
                    // Lines are spaced 0.17 apart and centred on the bond axis. Three copies sit
                    // at −0.17, 0 and +0.17, and two at ±0.085.
                    var o=normal*((k-(copies-1)*.5)*.17); var s=a+o; var t=bb+o; var mid=s+(t-s)*.5;
                    // The second aromatic line is dashed as four short segments, each spanning
                    // 0.035–0.17 of its quarter, with the first two in atom A's colour and the
                    // last two in atom B's. All other lines are solid, thicker when single, and
                    // split at the midpoint into two halves coloured by their atom.
                    if(aromatic&&k==1){ for(int q=0;q<4;q++) AddCylinder(group,s+(t-s)*(q*.25+.035),s+(t-s)*(q*.25+.17),.042,materials[atoms[q<2?b.A:b.B].Element]); }
                    else { double radius=copies==1?.087:.055; AddCylinder(group,s,mid,radius,materials[atoms[b.A].Element]); AddCylinder(group,mid,t,radius,materials[atoms[b.B].Element]); }
                }
            }
            // Model state is recorded only after the whole group has been built without error.
            group.Freeze(); molecule.Content=group; atomCount=atoms.Length; bondCount=bonds.Length; canonical=canonicalSmiles; method=sourceMethod;
            // This is the farthest atom centre from the origin plus 0.48, which is more than the
            // largest sphere radius (0.36), so all atom surfaces fall inside the fitted view.
            radius = p.Max(q => ((Vector3D)q).Length) + 0.48; ResetView();
        }
        private static Boolean Finite(Double v) { return !Double.IsNaN(v)&&!Double.IsInfinity(v); }
        // Materials and geometry are immutable and frozen. One frozen mesh is
        // shared by all shapes, while each shape carries its own transform.
        private static GeometryModel3D Shape(MeshGeometry3D mesh,Material material,Matrix3D matrix){return new GeometryModel3D(mesh,material){BackMaterial=material,Transform=new MatrixTransform3D(matrix)};}
        // Draw bonds as solid WPF cylinders between atomic centres. The inputs
        // have already been centred by SetModel and reject zero-length bonds.
        private static void AddCylinder(Model3DGroup g,Point3D a,Point3D b,Double r,Material material){
            // x and y form an orthonormal frame across the bond. z is normalised only to derive
            // them, while the raw axis keeps the bond length.
            var axis=b-a; var z=axis; z.Normalize(); var x=Vector3D.CrossProduct(z,Math.Abs(z.Y)<.85?new Vector3D(0,1,0):new Vector3D(1,0,0)); x.Normalize(); var y=Vector3D.CrossProduct(z,x);
            // Maps the unit cylinder's x and y onto a ring of radius r, its z = 1 end onto b, and
            // its origin onto a.
            Matrix3D m=new Matrix3D(x.X*r,x.Y*r,x.Z*r,0,y.X*r,y.Y*r,y.Z*r,0,axis.X,axis.Y,axis.Z,0,a.X,a.Y,a.Z,1);
            g.Children.Add(Shape(Cylinder,material,m));
        }
        // Frozen diffuse material per element: C, H, N, O, P, S, halides and Si
        // have their own colours, other elements share a neutral one.
        private static Material MaterialFor(String e){String color;switch(e){case "C":color="#434a55";break;case "H":color="#d3dbe4";break;case "N":color="#416ddb";break;case "O":color="#d33639";break;case "S":color="#e3ba27";break;case "P":color="#e88629";break;case "Cl":color="#3b9d50";break;case "F":color="#70c65c";break;case "Br":color="#aa4b36";break;case "I":color="#8956ad";break;case "Si":color="#c69a73";break;default:color="#7197a2";break;}var m=new DiffuseMaterial(new SolidColorBrush((Color)ColorConverter.ConvertFromString(color)));m.Freeze();return m;}
        // Segmented polar approximation to a unit sphere, shared by all atoms.
        // Fixed divisions are cheap enough.
        private static MeshGeometry3D MakeSphere(){var m=new MeshGeometry3D();const int lat=12,lon=20;for(int a=0;a<=lat;a++)for(int o=0;o<=lon;o++){double t=Math.PI*a/lat,p=Math.PI*2*o/lon;var n=new Vector3D(Math.Sin(t)*Math.Cos(p),Math.Cos(t),Math.Sin(t)*Math.Sin(p));m.Positions.Add((Point3D)n);m.Normals.Add(n);}for(int a=0;a<lat;a++)for(int o=0;o<lon;o++){int k=a*(lon+1)+o;Tri(m,k,k+1,k+lon+1);Tri(m,k+1,k+lon+2,k+lon+1);}m.Freeze();return m;}
        // A unit cylinder with ends at z=0 and z=1. The caller transforms x/y
        // to the bond radius and z to the bond length.
        private static MeshGeometry3D MakeCylinder(){var m=new MeshGeometry3D();const int n=12;for(int i=0;i<=n;i++){var d=new Vector3D(Math.Cos(i*2*Math.PI/n),Math.Sin(i*2*Math.PI/n),0);m.Positions.Add(new Point3D(d.X,d.Y,0));m.Positions.Add(new Point3D(d.X,d.Y,1));m.Normals.Add(d);m.Normals.Add(d);}for(int i=0;i<n;i++){int k=2*i;Tri(m,k,k+2,k+1);Tri(m,k+2,k+3,k+1);}m.Freeze();return m;}
        /// <summary>
        /// Appends one triangle by vertex index. The winding order decides which side counts as
        /// front.
        /// </summary>
        private static void Tri(MeshGeometry3D m,Int32 a,Int32 b,Int32 c){m.TriangleIndices.Add(a);m.TriangleIndices.Add(b);m.TriangleIndices.Add(c);}
        private void ResetView(){yaw=pitch=0;zoom=1;UpdateState();}
        /// <summary>
        /// The remainder keeps each angle within (−360, 360): 350 + 15 becomes 5, and −10 − 15
        /// stays −25.
        /// </summary>
        private void RotateBy(Double dx,Double dy){yaw=(yaw+dx)%360;pitch=(pitch+dy)%360;UpdateState();}
        /// <summary>
        /// Clamps the new zoom, so 3.5 × 1.25 = 4.375 is stored as 4.
        /// </summary>
        private void ZoomBy(Double factor){zoom=Math.Max(.35,Math.Min(4,zoom*factor));UpdateState();}
        /// <summary>
        /// With aspect a clamped to at least 1, the visible height is 2.15·radius/zoom. For
        /// example, a 330×165 surface gives a = 2, and radius 3 at zoom 1 gives Width 12.9 and a
        /// height of 6.45, enough for a diameter of 6. The camera sits 4·radius out with a far
        /// plane of 8·radius + 1, which covers the whole bounding sphere. Pitch about X is combined
        /// with yaw about Y.
        /// </summary>
        private void UpdateCamera(){double a=surface.ActualHeight>0?Math.Max(1,surface.ActualWidth/surface.ActualHeight):1;camera.Width=2.15*radius*a/zoom;camera.Position=new Point3D(0,0,4*radius);camera.LookDirection=new Vector3D(0,0,-1);camera.UpDirection=new Vector3D(0,1,0);camera.NearPlaneDistance=.02;camera.FarPlaneDistance=8*radius+1;orientation.Quaternion=new Quaternion(new Vector3D(1,0,0),pitch)*new Quaternion(new Vector3D(0,1,0),yaw);}
        /// <summary>
        /// Buttons are enabled only while a model is shown. Angles and zoom are formatted with the
        /// invariant culture, and the surface's help text repeats the status and view lines for
        /// screen readers.
        /// </summary>
        private void UpdateState(){UpdateCamera();bool has=atomCount>0;zoomIn.IsEnabled=zoomOut.IsEnabled=reset.IsEnabled=has;state.Text=has?String.Format(CultureInfo.InvariantCulture,"{0} {1:0}° / {2:0}° · Zoom {3:0}%",T("Vista","View"),yaw,pitch,zoom*100):"";status.Text=has?canonical+" · "+atomCount+T(" átomos"," atoms")+" · "+bondCount+T(" enlaces"," bonds")+" · "+method:"";instructions.Visibility=has?Visibility.Visible:Visibility.Collapsed;AutomationProperties.SetHelpText(surface,has?status.Text+" · "+state.Text:"");}

        // Border exposed to automation as a plain framework element.
        private sealed class InputSurface : Border
        {
            /// <summary>
            /// Returns a FrameworkElementAutomationPeer so the surface's automation name, id and
            /// help text are exposed to UI Automation.
            /// </summary>
            protected override AutomationPeer OnCreateAutomationPeer()
            {
                return new FrameworkElementAutomationPeer(this);
            }
        }
    }
}
