// Stand-in hook, not part of Add-in Express: the host program (ExcelHost) calls it to do what Excel and
// Add-in Express do with a loaded add-in: create its modules, register its worksheet functions with the Excel
// stand-in, raise startup, click ribbon controls, open dynamic menus and raise workbook events.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;
using Excel = Microsoft.Office.Interop.Excel;

namespace AddinExpress.MSO
{
    public static class ADXHost
    {
        const BindingFlags Members = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.IgnoreCase;
        static ADXAddinModule addin;
        static ADXRibbonButton[] menuButtons = new ADXRibbonButton[0];

        // Creates the add-in module (HostApplication = excelApp) and the XLL module(s) with their additional
        // modules; registers every described worksheet function with Excel.Application.RegisterFunction; then
        // raises AddinStartupComplete. Errors are printed, not thrown. RTD server modules are left to the Excel
        // stand-in, which creates one, as Excel does, at the first RTD call naming its ProgId.
        public static ADXAddinModule Load(Assembly addinAssembly, object excelApp)
        {
            Type[] types = addinAssembly.GetTypes().Where(t => t.IsClass && !t.IsAbstract).ToArray();
            addin = (ADXAddinModule)Activator.CreateInstance(types.First(t => t.IsSubclassOf(typeof(ADXAddinModule))));
            addin.HostApplication = excelApp;

            foreach (Type t in types.Where(t => t.IsSubclassOf(typeof(ADXXLLModule))))
            {
                var xll = (ADXXLLModule)Activator.CreateInstance(t);
                RegisterFunctions(xll, xll, xll.GetContainer());
                foreach (var item in xll.Modules)
                {
                    Type moduleType = types.FirstOrDefault(m => m.IsSubclassOf(typeof(ADXXLLAdditionalModule)) && IsNamed(m, item.ModuleProgID));
                    if (moduleType == null)
                    {
                        Console.Error.WriteLine("No module " + item.ModuleProgID + ".");
                        continue;
                    }
                    var module = (ADXXLLAdditionalModule)Activator.CreateInstance(moduleType);
                    RegisterFunctions(xll, module, module.GetContainer());
                }
            }

            Print(Raise(addin.RaiseAddinStartupComplete, addin.RaiseOnError));
            return addin;
        }

        static bool IsNamed(Type t, string progId)
        {
            return string.Equals(t.GetCustomAttribute<ProgIdAttribute>()?.Value, progId, StringComparison.OrdinalIgnoreCase)
                || string.Equals(t.FullName, progId, StringComparison.OrdinalIgnoreCase);
        }

        // Each descriptor's FunctionName calls the Shared method of that name on the module's nested XLLContainer.
        static void RegisterFunctions(ADXXLLModule owner, Component module, IContainer container)
        {
            if (container == null) return;
            Type holder = module.GetType().GetNestedType("XLLContainer", BindingFlags.Public | BindingFlags.NonPublic);
            foreach (var category in container.Components.OfType<ADXExcelFunctionCategory>())
                foreach (var descriptor in category.FunctionDescriptors)
                {
                    MethodInfo[] methods = holder == null ? new MethodInfo[0] : holder
                        .GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
                        .Where(m => string.Equals(m.Name, descriptor.FunctionName, StringComparison.OrdinalIgnoreCase))
                        .OrderBy(m => m.GetParameters().Length).ToArray();
                    if (methods.Length == 0)
                        Console.Error.WriteLine("No function " + descriptor.FunctionName + ".");
                    else
                        Excel.Application.RegisterFunction(descriptor.FunctionName, args => Call(owner, methods, args ?? new object[0]));
                }
        }

        // Wrong arguments give #VALUE!; so does an exception in the function, after the XLL module's OnError.
        static object Call(ADXXLLModule owner, MethodInfo[] methods, object[] args)
        {
            MethodInfo method = methods.FirstOrDefault(m => m.GetParameters().Length >= args.Length);
            if (method == null) return ErrorValues.Value;
            object[] call;
            try
            {
                call = method.GetParameters().Select((p, i) => Argument(p, i < args.Length ? args[i] : null)).ToArray();
            }
            catch (Exception)
            {
                return ErrorValues.Value;
            }
            object result = ErrorValues.Value;
            Print(Raise(() => result = method.Invoke(null, call), owner.RaiseOnError));
            return result;
        }

        // A missing or empty argument takes the parameter's Optional value, else Missing (Object), "" or zero.
        // A number for a Date is a date serial, as Excel passes dates.
        static object Argument(ParameterInfo p, object value)
        {
            Type type = p.ParameterType.IsByRef ? p.ParameterType.GetElementType() : p.ParameterType;
            if (value == null || value is Missing || value is DBNull)
            {
                if (p.IsOptional) return p.DefaultValue;
                if (type == typeof(object)) return Type.Missing;
                if (type == typeof(string)) return "";
                return type.IsValueType ? Activator.CreateInstance(type) : null;
            }
            if (type == typeof(object)) return value;
            if (type == typeof(DateTime) && value is double serial) return DateTime.FromOADate(serial);
            return Conversions.ChangeType(value, type);
        }

        // Clicks a button or check box named by its field on the add-in module, or by its Id (also the buttons
        // of the last opened menu). A check box or toggle button flips Pressed first. Returns null when clicked,
        // else why not: no such control, hidden or disabled (itself or a parent), or the handler's exception
        // that the add-in module's OnError did not handle.
        public static string Click(string control)
        {
            ADXRibbonControl c = Find(control);
            string refusal = Refusal(c, control);
            if (refusal != null) return refusal;
            if (c is ADXRibbonCheckBox box)
            {
                box.pressed = !box.pressed;
                return Raise(box.RaiseOnClick, addin.RaiseOnError);
            }
            if (c is ADXRibbonButton button)
            {
                if (button.ToggleButton) button.pressed = !button.pressed;
                return Raise(button.RaiseOnClick, addin.RaiseOnError);
            }
            return control + " cannot be clicked.";
        }

        // Opens a menu named by its field: raises OnCreate and returns the menu's buttons, its own and those the
        // handler added. error is null, or why the menu did not open.
        public static ADXRibbonButton[] OpenMenu(string menu, out string error)
        {
            ADXRibbonControl c = Find(menu);
            error = Refusal(c, menu);
            if (error == null && !(c is ADXRibbonMenu)) error = menu + " is not a menu.";
            if (error != null) return new ADXRibbonButton[0];
            var m = (ADXRibbonMenu)c;
            var e = new ADXRibbonCreateMenuEventArgs();
            error = Raise(() => m.RaiseOnCreate(e), addin.RaiseOnError);
            foreach (var button in e.Added) button.Parent = m;
            menuButtons = m.Controls.OfType<ADXRibbonButton>().Concat(e.Added).ToArray();
            return menuButtons;
        }

        // Raise the add-in's ADXExcelAppEvents events, as Excel does when a workbook opens or is created.
        public static void WorkbookOpen(object workbook) { RaiseAppEvent(a => a.RaiseWorkbookOpen(workbook)); }
        public static void NewWorkbook(object workbook) { RaiseAppEvent(a => a.RaiseNewWorkbook(workbook)); }

        static void RaiseAppEvent(Action<ADXExcelAppEvents> raise)
        {
            foreach (var events in Components(addin).OfType<ADXExcelAppEvents>())
                Print(Raise(() => raise(events), addin.RaiseOnError));
        }

        static IEnumerable<IComponent> Components(ADXAddinModule module)
        {
            var container = module?.GetContainer();
            return container == null ? Enumerable.Empty<IComponent>() : container.Components.Cast<IComponent>();
        }

        // A Visual Basic WithEvents field X compiles to a property X over a field _X.
        static ADXRibbonControl Find(string name)
        {
            if (addin == null || string.IsNullOrEmpty(name)) return null;
            for (Type t = addin.GetType(); t != null; t = t.BaseType)
            {
                PropertyInfo p = t.GetProperty(name, Members | BindingFlags.DeclaredOnly);
                if (p != null && p.GetIndexParameters().Length == 0 && p.GetValue(addin) is ADXRibbonControl fromProperty)
                    return fromProperty;
                FieldInfo f = t.GetField(name, Members | BindingFlags.DeclaredOnly) ?? t.GetField("_" + name, Members | BindingFlags.DeclaredOnly);
                if (f != null && f.GetValue(addin) is ADXRibbonControl fromField)
                    return fromField;
            }
            bool ById(ADXRibbonControl c) => string.Equals(c.Id, name, StringComparison.OrdinalIgnoreCase);
            return menuButtons.FirstOrDefault(ById) ?? Components(addin).OfType<ADXRibbonControl>().LastOrDefault(ById);
        }

        static string Refusal(ADXRibbonControl c, string name)
        {
            if (c == null) return "No control " + name + ".";
            for (; c != null; c = c.Parent)
            {
                if (!c.visible) return name + " is hidden" + (c.Id == null ? "." : " (" + c.Id + ").");
                if (!c.enabled) return name + " is disabled.";
            }
            return null;
        }

        // Runs an event's handlers. An exception they throw goes to the owning module's OnError; returns null when
        // none was thrown or OnError handled it, else the exception's text.
        internal static string Raise(Action raise, Func<Exception, bool> onError)
        {
            try
            {
                raise();
                return null;
            }
            catch (Exception ex)
            {
                ex = Unwrap(ex);
                try
                {
                    return onError(ex) ? null : Describe(ex);
                }
                catch (Exception inner)
                {
                    return Describe(ex) + Environment.NewLine + "OnError: " + Describe(Unwrap(inner));
                }
            }
        }

        static Exception Unwrap(Exception ex) { return ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex; }

        internal static void Print(string error) { if (error != null) Console.Error.WriteLine(error); }

        internal static string Describe(Exception ex) { return ex.GetType().Name + ": " + ex.Message; }
    }
}
