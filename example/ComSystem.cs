using System;
using System.Dynamic;
using System.Reflection;
using System.Windows.Forms;
using LANNONOR.UtilFunctions.COM.System.Windows.Forms;
using COMSys = LANNONOR.UtilFunctions.COM.System;

namespace Example
{
    static partial class Program
    {
        /// <summary>comsystem FILE FOLDER [PATTERN [LEFT TOP]]: special folders, file and folder exists,
        /// file count, and the title-bar check on a host form at LEFT,TOP</summary>
        static void Cmd_comsystem(string[] a)
        {
            var env = new COMSys.Environment();
            dynamic sf = env.SpecialFolders;
            Console.WriteLine("Desktop({0}): {1}", sf.Desktop, env.GetFolderPath(sf.Desktop));
            Console.WriteLine("Personal({0}): {1}", sf.Personal, env.GetFolderPath(sf.Personal));
            Console.WriteLine("ApplicationData({0}): {1}", sf.ApplicationData, env.GetFolderPath(sf.ApplicationData));
            Console.WriteLine("LocalApplicationData({0}): {1}", sf.LocalApplicationData, env.GetFolderPath(sf.LocalApplicationData));
            Console.WriteLine("File.Exists: " + new COMSys.IO.File().Exists(a[0]));
            var dir = new COMSys.IO.Directory();
            Console.WriteLine("Directory.Exists: " + dir.Exists(a[1]));
            Console.WriteLine("FileCount: " + (a.Length > 2 ? dir.FileCount(a[1], a[2]) : dir.FileCount(a[1])));

            var form = new Form { StartPosition = FormStartPosition.Manual, Left = a.Length > 4 ? int.Parse(a[3]) : -5000, Top = a.Length > 4 ? int.Parse(a[4]) : -5000, Width = 400, Height = 300 };
            // The host hands its form through COM late binding, whose member names are not case-sensitive.
            dynamic vfp = new Dispatch(form);
            Console.WriteLine("form left={0} top={1} width={2} height={3}", form.Left, form.Top, form.Width, form.Height);
            var screen = new VfpScreen();
            Console.WriteLine("TitleBarIsInScreen: " + screen.TitleBarIsInScreen(ref vfp));
            Console.WriteLine("MakeSureTitleBarIsInScreen: " + screen.MakeSureTitleBarIsInScreen(ref vfp));
            Console.WriteLine("form left={0} top={1} width={2} height={3}", form.Left, form.Top, form.Width, form.Height);
        }

        /// <summary>Late binding to an object's properties by name regardless of case, as COM's IDispatch does.</summary>
        class Dispatch : DynamicObject
        {
            readonly object target;
            public Dispatch(object target) { this.target = target; }
            PropertyInfo Prop(string name) { return target.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase); }
            public override bool TryGetMember(GetMemberBinder binder, out object result) { result = Prop(binder.Name).GetValue(target); return true; }
            public override bool TrySetMember(SetMemberBinder binder, object value) { Prop(binder.Name).SetValue(target, value); return true; }
        }
    }
}
