// Stand-in for qiuguan.exe, the main program, which is not in this repository: it notes each
// start in qiuguan.log beside it and waits until it is stopped.
using System;
using System.IO;
using System.Threading;

File.AppendAllText(Path.Combine(AppContext.BaseDirectory, "qiuguan.log"), "started " + Environment.ProcessId + Environment.NewLine);
Thread.Sleep(Timeout.Infinite);
