// Stands in for Add-in Express (AddinExpress.MSO): the add-in module, the XLL module and its additional
// modules, worksheet function descriptors, ADXExcelRef, Excel application events, error event args and enums.
// Written from the add-in's calls only; ADXHost (ADXHost.cs) plays Excel's part in loading them.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Excel = Microsoft.Office.Interop.Excel;

namespace AddinExpress.MSO
{
    public enum ADXOfficeHostApp { ohaExcel }

    /// <summary>
    /// Only Caller and SheetNm exist in this stub, while the Add-in Express enum lists many more
    /// Excel C API functions. CallWorksheetFunction here treats every value other than Caller as
    /// SheetNm.
    /// </summary>
    public enum ADXExcelWorksheetFunction { Caller, SheetNm }

    // Excel's cell error codes; CVErr adds them to 0x800A0000.
    public enum ADXxlCVError { xlErrNull = 2000 }

    public class ADXErrorEventArgs : EventArgs
    {
        internal ADXErrorEventArgs(Exception error) { ADXError = error; }
        public Exception ADXError { get; }
        public bool Handled { get; set; }
    }

    public delegate void ADXError_EventHandler(ADXErrorEventArgs e);

    public class ADXAddinModule : Component
    {
        public ADXAddinModule() { CurrentInstance = this; }

        public static ADXAddinModule CurrentInstance { get; private set; }

        // COM registration: nothing to register without COM.
        public static void ADXRegister(Type t) { }
        public static void ADXUnregister(Type t) { }

        public virtual IContainer GetContainer() { return null; }
        public virtual void UninstallControls() { }

        // Set by ADXHost.Load: the Excel application object.
        public object HostApplication { get; internal set; }
        public string AddinName { get; set; }
        public ADXOfficeHostApp SupportedApps { get; set; }

        // No update service here: there is never an update.
        public void CheckForUpdates() { }

        public event EventHandler AddinStartupComplete;
        internal void RaiseAddinStartupComplete() { AddinStartupComplete?.Invoke(this, EventArgs.Empty); }

        public event ADXError_EventHandler OnError;
        internal bool RaiseOnError(Exception ex)
        {
            var e = new ADXErrorEventArgs(ex);
            OnError?.Invoke(e);
            return e.Handled;
        }
    }

    public class ADXXLLModule : Component
    {
        public ADXXLLModule() { CurrentInstance = this; }

        public static ADXXLLModule CurrentInstance { get; private set; }

        /// <summary>
        /// This method and UnregisterXLLInternal are empty in this stub, so nothing is written for
        /// Excel to find. Add-in Express registers or unregisters the XLL add-in here.
        /// </summary>
        public static void RegisterXLLInternal(Type t) { }
        public static void UnregisterXLLInternal(Type t) { }

        public virtual IContainer GetContainer() { return null; }

        public string AddinName { get; set; }
        public List<ADXXLLAdditionalModuleItem> Modules { get; } = new List<ADXXLLAdditionalModuleItem>();

        public event ADXError_EventHandler OnError;
        internal bool RaiseOnError(Exception ex)
        {
            var e = new ADXErrorEventArgs(ex);
            OnError?.Invoke(e);
            return e.Handled;
        }

        // Caller: the cell being calculated (Nothing outside a calculation). SheetNm: "[Book]Sheet" of a reference.
        public object CallWorksheetFunction(ADXExcelWorksheetFunction function, params object[] parameters)
        {
            if (function == ADXExcelWorksheetFunction.Caller)
            {
                Excel.Range cell = Excel.Application.CallerCell;
                if (cell == null) return null;
                // The reference always covers one cell, the caller's first, with Row and Column
                // moved from 1-based to 0-based. In Excel, the caller of a multi-cell array
                // formula is the whole range.
                return new ADXExcelRef(cell.Row - 1, cell.Column - 1, cell.Worksheet.Name, cell.Worksheet.Parent.Name);
            }
            var reference = parameters != null && parameters.Length > 0 ? parameters[0] as ADXExcelRef : null;
            if (reference == null) throw new ArgumentException("SheetNm needs an ADXExcelRef.");
            return "[" + reference.BookName + "]" + reference.SheetName;
        }
    }

    public class ADXXLLAdditionalModule : Component
    {
        public virtual IContainer GetContainer() { return null; }
        public string ModuleName { get; set; }
    }

    public class ADXXLLAdditionalModuleItem : Component
    {
        public ADXXLLAdditionalModuleItem(IContainer container) { container?.Add(this); }
        public string ModuleProgID { get; set; }
    }

    public class ADXExcelFunctionCategory : Component
    {
        public ADXExcelFunctionCategory(IContainer container) { container?.Add(this); }
        public string CategoryName { get; set; }
        public List<ADXExcelFunctionDescriptor> FunctionDescriptors { get; } = new List<ADXExcelFunctionDescriptor>();
    }

    public class ADXExcelFunctionDescriptor : Component
    {
        public ADXExcelFunctionDescriptor(IContainer container) { container?.Add(this); }
        public string FunctionName { get; set; }
    }

    // A reference to cells of one sheet; rows and columns 0-based.
    public class ADXExcelRef
    {
        internal ADXExcelRef(int row, int column, string sheetName, string bookName)
        {
            RowFirst = RowLast = row;
            ColumnFirst = ColumnLast = column;
            SheetName = sheetName;
            BookName = bookName;
        }

        public int RowFirst { get; }
        public int RowLast { get; }
        public int ColumnFirst { get; }
        public int ColumnLast { get; }
        internal string SheetName { get; }
        internal string BookName { get; }

        // "$A$1", or "$A$1:$B$2" for more than one cell.
        public string ConvertToA1Style()
        {
            string first = "$" + ColumnLetters(ColumnFirst) + "$" + (RowFirst + 1);
            if (RowFirst == RowLast && ColumnFirst == ColumnLast) return first;
            return first + ":$" + ColumnLetters(ColumnLast) + "$" + (RowLast + 1);
        }

        static string ColumnLetters(int column)
        {
            string s = "";
            for (int n = column + 1; n > 0; n = (n - 1) / 26) s = (char)('A' + (n - 1) % 26) + s;
            return s;
        }
    }

    public delegate void ADXExcelWorkbook_EventHandler(object sender, object workbook);

    public class ADXExcelAppEvents : Component
    {
        public ADXExcelAppEvents(IContainer container) { container?.Add(this); }

        public event ADXExcelWorkbook_EventHandler WorkbookOpen;
        public event ADXExcelWorkbook_EventHandler NewWorkbook;

        internal void RaiseWorkbookOpen(object workbook) { WorkbookOpen?.Invoke(this, workbook); }
        internal void RaiseNewWorkbook(object workbook) { NewWorkbook?.Invoke(this, workbook); }
    }

    internal static class ErrorValues
    {
        // Cell error values as Excel reads them back from COM: 0x800A0000 + xlErr code.
        internal static object Value => new ErrorWrapper(-2146828288 + 2015); // #VALUE!
        internal static object NA => new ErrorWrapper(-2146828288 + 2042);    // #N/A
    }
}
