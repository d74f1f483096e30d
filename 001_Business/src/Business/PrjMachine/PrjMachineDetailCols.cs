/*
 * Fixed zero-based column positions, 0 through 9, for a machine detail grid, from the GLj code
 * column through the type column, read as static indices.
 */
namespace Business.PrjMachine
{
    public class PrjMachineDetailCols
    {
        public static int ColGLjCode = 0;
        public static int ColDetailCode = 1;
        public static int ColName = 2;
        public static int ColUnit = 3;
        public static int ColPrice = 4;
        public static int ColLimitPrice = 5;
        public static int ColOldAmount = 6;
        public static int ColChangeFormula = 7;
        public static int ColNewAmount = 8;
        public static int ColType = 9;
    }
}
