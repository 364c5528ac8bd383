/*
 * Writes a DataTable into a new Excel workbook through Office Interop, with the column names in
 * row 1 as a gray, bold header and all values from row 2 on as text. With a non-empty path the
 * workbook is saved there, replacing any existing file. After a successful write the Excel window
 * is made visible in both cases. Any failure is rethrown as an Exception whose message starts with
 * "ExportToExcel:".
 */
using System;
using System.Data;

namespace ReportFunktionen
{
    public static class My_DataTable_Extensions
    {
        public static void ExportToExcel(this DataTable DataTable, string ExcelFilePath = null)
        {
            try
            {
                int ColumnsCount;

                // ColumnsCount is assigned inside the condition, and a null table or one without
                // columns stops here before Excel is started.
                if (DataTable == null || (ColumnsCount = DataTable.Columns.Count) == 0)
                    throw new Exception("ExportToExcel: Null or empty input table!\n");

                // load excel, and create a new workbook
                Microsoft.Office.Interop.Excel.Application Excel = new Microsoft.Office.Interop.Excel.Application();
                Excel.Workbooks.Add();

                // single worksheet
                Microsoft.Office.Interop.Excel._Worksheet Worksheet = Excel.ActiveSheet;

                object[] Header = new object[ColumnsCount];

                // column headings               
                for (int i = 0; i < ColumnsCount; i++)
                    Header[i] = DataTable.Columns[i].ColumnName;

                Microsoft.Office.Interop.Excel.Range HeaderRange = Worksheet.get_Range((Microsoft.Office.Interop.Excel.Range)(Worksheet.Cells[1, 1]), (Microsoft.Office.Interop.Excel.Range)(Worksheet.Cells[1, ColumnsCount]));
                HeaderRange.Value = Header;
                HeaderRange.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
                HeaderRange.Font.Bold = true;

                // DataCells
                int RowsCount = DataTable.Rows.Count;
                // Values are copied into one two-dimensional array and written to the range with a
                // single Value assignment instead of cell by cell.
                object[,] Cells = new object[RowsCount, ColumnsCount];

                for (int j = 0; j < RowsCount; j++)
                    for (int i = 0; i < ColumnsCount; i++)
                        Cells[j, i] = DataTable.Rows[j][i];

                Microsoft.Office.Interop.Excel.Range CellsRange = Worksheet.get_Range((Microsoft.Office.Interop.Excel.Range)(Worksheet.Cells[2, 1]), (Microsoft.Office.Interop.Excel.Range)(Worksheet.Cells[RowsCount + 1, ColumnsCount]));
                // The text format "@" is set before the values are written, so Excel keeps them as
                // strings instead of turning them into numbers or dates.
                CellsRange.NumberFormat = "@";
                CellsRange.Value = Cells;

                // check fielpath
                if (ExcelFilePath != null && ExcelFilePath != "")
                {
                    try
                    {
                        // An existing file is deleted first, and the method waits 500 ms before
                        // SaveAs writes the new one.
                        if (System.IO.File.Exists(ExcelFilePath)) { System.IO.File.Delete(ExcelFilePath); System.Threading.Thread.Sleep(500); }

                        Worksheet.SaveAs(ExcelFilePath);

                        Excel.Visible = true;
                    }
                    catch (Exception ex)
                    { throw new Exception("ExportToExcel: Excel file could not be saved! Check filepath.\n" + ex.Message); }
                }
                else // no filepath is given
                {
                    Excel.Visible = true;
                }
            }
            catch (Exception ex)
            { throw new Exception("ExportToExcel: \n" + ex.Message); }
        }
    }
}
