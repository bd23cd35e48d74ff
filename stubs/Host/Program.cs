// The host example: does AutoCAD's part for one plug-in command on the stand-in drawing.
// Usage: AcadHost.exe DRAWING PLUGIN.dll COMMAND
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Runtime;
using AcadApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Forms = System.Windows.Forms;

namespace AcadHost
{
    public static class Host
    {
        private static readonly List<IExtensionApplication> apps = new List<IExtensionApplication>();
        private static Assembly plugin;

        /// <summary>Opens the drawing, loads the plug-in and initialises its applications.</summary>
        public static void Load(string drawing, string pluginPath)
        {
            AcadApp.DocumentManager.Open(drawing);
            plugin = Assembly.LoadFrom(pluginPath);
            foreach (var type in Types().Where(t => typeof(IExtensionApplication).IsAssignableFrom(t) && !t.IsAbstract))
            {
                var app = (IExtensionApplication)Activator.CreateInstance(type);
                app.Initialize();
                apps.Add(app);
            }
        }

        /// <summary>The plug-in's types that load here: those built on WPF do not under Mono.</summary>
        private static IEnumerable<Type> Types()
        {
            try { return plugin.GetTypes(); }
            catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null); }
        }

        /// <summary>Runs a CommandMethod command of the loaded plug-in, as typed at the command line.</summary>
        public static void RunCommand(string name)
        {
            var method = Types().SelectMany(t => t.GetMethods())
                .FirstOrDefault(m => m.GetCustomAttributes<CommandMethodAttribute>()
                    .Any(a => string.Equals(a.GlobalName, name, StringComparison.OrdinalIgnoreCase)))
                ?? throw new ArgumentException("Unknown command: " + name);
            AcadApp.DocumentManager.MdiActiveDocument.SendCommand(name);
            var target = method.IsStatic ? null
                : (object)apps.FirstOrDefault(a => a.GetType() == method.DeclaringType) ?? Activator.CreateInstance(method.DeclaringType);
            method.Invoke(target, null);
        }

        /// <summary>Keeps Windows Forms events going while the command's windows are open.</summary>
        public static void WaitForWindows()
        {
            while (Forms.Application.OpenForms.Count > 0)
            {
                Forms.Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
        }

        public static void Terminate()
        {
            foreach (var app in apps) app.Terminate();
            apps.Clear();
        }

        public static int Main(string[] args)
        {
            if (args.Length != 3)
            {
                Console.Error.WriteLine("Usage: AcadHost.exe DRAWING PLUGIN.dll COMMAND");
                return 2;
            }
            // AutoCAD's own program is native, so a plug-in sees no managed entry assembly: the
            // command runs in an application domain of its own to keep it so.
            var domain = AppDomain.CreateDomain("AutoCAD", null, AppDomain.CurrentDomain.SetupInformation);
            domain.SetData("args", args);
            domain.DoCallBack(Run);
            return 0;
        }

        private static void Run()
        {
            var args = (string[])AppDomain.CurrentDomain.GetData("args");
            Load(args[0], args[1]);
            RunCommand(args[2]);
            WaitForWindows();
            Terminate();
        }
    }
}
