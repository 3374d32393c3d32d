/*
 * Result codes for checking a file: zero means the file is fine, and each other value names a
 * problem.
 */
namespace Galvator.DecisionTools.NeuralNets
{
    public enum CheckFileMessage : int 
    { 
        FileOK = 0, 
        FileDoesNotExist = 1, 
        FileNotAccessible = 2, 
        FileInWrongFormat = 3, 
        FileVersionProblem = 4, 
        OtherProblemReadingFile = 5, 
        OriginalFormat = 6 
    }
}
