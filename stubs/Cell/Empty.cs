namespace CELL50Lib { }
