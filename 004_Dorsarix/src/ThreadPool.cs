// The worker pool of the Dorsarix libraries: one file, linked into 004 (Image) and 005 (Video).
// A ThreadNode is one job on the pool; a ThreadNode* is its number in the pool's table.
internal struct Thread { }
internal struct ThreadNode { }

internal partial class Module1
{
    internal sealed class PoolJob
    {
        internal System.Action<PoolJob> Run;
        internal volatile bool Quit;
        internal bool Released;
        internal long Node;
    }

    static readonly object poolGate = new object();
    static readonly System.Collections.Generic.List<System.Threading.Thread> workers = new System.Collections.Generic.List<System.Threading.Thread>();
    static readonly System.Collections.Generic.LinkedList<PoolJob> pending = new System.Collections.Generic.LinkedList<PoolJob>();
    static readonly System.Collections.Generic.List<PoolJob> running = new System.Collections.Generic.List<PoolJob>();
    static readonly System.Collections.Generic.Dictionary<long, PoolJob> nodes = new System.Collections.Generic.Dictionary<long, PoolJob>();
    static long lastNode;
    static bool poolStopping;

    internal static void InitThreads(int threadCount)
    {
        lock (poolGate)
        {
            poolStopping = false;
            for (int i = 0; i < threadCount; i++)
            {
                var worker = new System.Threading.Thread(WorkerLoop) { IsBackground = true, Name = "Dorsarix worker " + workers.Count };
                workers.Add(worker);
                worker.Start();
            }
        }
    }

    static void WorkerLoop()
    {
        while (true)
        {
            PoolJob job;
            lock (poolGate)
            {
                while (pending.Count == 0 && !poolStopping)
                    System.Threading.Monitor.Wait(poolGate);
                if (pending.Count == 0)
                    return;
                job = pending.First.Value;
                pending.RemoveFirst();
                running.Add(job);
            }
            try { job.Run(job); }
            finally
            {
                lock (poolGate)
                {
                    running.Remove(job);
                    System.Threading.Monitor.PulseAll(poolGate);
                }
            }
        }
    }

    /// <summary>Queues a job; the returned node stays valid until PostThreadNode.</summary>
    internal static unsafe ThreadNode* QueueThreadNode(System.Action<PoolJob> run)
    {
        var job = new PoolJob { Run = run };
        lock (poolGate)
        {
            nodes[job.Node = ++lastNode] = job;
            pending.AddLast(job);
            System.Threading.Monitor.PulseAll(poolGate);
        }
        return (ThreadNode*)job.Node;
    }

    /// <summary>Called by a job when it ends: runs ended unless the owner has posted the node.</summary>
    internal static void EndJob(PoolJob job, System.Action ended)
    {
        lock (job)
            if (!job.Released)
                ended();
        lock (poolGate)
            nodes.Remove(job.Node);
    }

    /// <summary>The owner lets go of the node: its job quits and no longer calls back.</summary>
    internal static unsafe void PostThreadNode(ThreadNode* node)
    {
        PoolJob job;
        lock (poolGate)
            if (!nodes.TryGetValue((long)node, out job))
                return;
        lock (job)
        {
            job.Quit = true;
            job.Released = true;
        }
    }

    internal static void WaitAllThreads()
    {
        lock (poolGate)
            while (pending.Count > 0 || running.Count > 0)
                System.Threading.Monitor.Wait(poolGate);
    }

    /// <summary>Running jobs are told to quit; queued ones still run.</summary>
    internal static void AbortAllThreads()
    {
        lock (poolGate)
            foreach (PoolJob job in running)
                job.Quit = true;
    }

    /// <summary>Every job, queued or running, is told to quit; queued ones end without working.</summary>
    internal static void KillAllThreads()
    {
        lock (poolGate)
        {
            foreach (PoolJob job in pending)
                job.Quit = true;
            foreach (PoolJob job in running)
                job.Quit = true;
        }
    }

    internal static void ShutdownThreads()
    {
        System.Threading.Thread[] stopping;
        lock (poolGate)
        {
            KillAllThreads();
            poolStopping = true;
            System.Threading.Monitor.PulseAll(poolGate);
            stopping = workers.ToArray();
            workers.Clear();
        }
        foreach (var worker in stopping)
            worker.Join();
    }

    internal static void OutputThreadInfo()
    {
        lock (poolGate)
        {
            System.Console.WriteLine("threads: {0}, jobs running: {1}, queued: {2}", workers.Count, running.Count, pending.Count);
            foreach (var worker in workers)
                System.Console.WriteLine("  {0} (id {1}) {2}", worker.Name, worker.ManagedThreadId, worker.ThreadState);
        }
    }
}
