// Stands in for Aspose.Tasks.Util: walking the task tree and collecting its tasks.
using System.Collections.Generic;

namespace Aspose.Tasks.Util
{
    public interface ITreeAlgorithm<T>
    {
        void Alg(T p_Element, int p_Level);
    }

    /// <summary>Collects the tasks visited, parent before children, in outline order.</summary>
    public class ChildTasksCollector : ITreeAlgorithm<Task>
    {
        public List<Task> Tasks { get; } = new List<Task>();
        public void Alg(Task p_Element, int p_Level) => Tasks.Add(p_Element);
    }

    public static class TaskUtils
    {
        public static void Apply(Task p_Root, ITreeAlgorithm<Task> p_Algorithm, int p_Level)
        {
            p_Algorithm.Alg(p_Root, p_Level);
            foreach (var child in p_Root.Children) Apply(child, p_Algorithm, p_Level + 1);
        }
    }
}
