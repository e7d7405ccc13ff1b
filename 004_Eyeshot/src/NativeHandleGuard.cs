using System;
using System.Windows.Forms;

internal sealed class NativeHandleGuard : IDisposable
{
    private IntPtr handle;
    public NativeHandleGuard()
    {
        handle = IntPtr.Zero;

        // Acquire and release both depend on the same flag, so handle stays IntPtr.Zero when it is
        // off.
        if (NativeMethods.cog)
            Acquire();
    }

    public void Dispose()
    {
        if (NativeMethods.cog)
            Release();
    }

    private void Acquire()
    {
        NativeMethods.coh(ref handle);
    }

    private void Release()
    {
        NativeMethods.com(handle);
    }

    // Executes the delegate in a new thread and wait for the thread completion. 
    public static void RunOnSeparateThread(MethodInvoker body)
    {
        Exception failure = null;

        // Exceptions are caught inside the thread, since an unhandled one there would end the
        // process instead of reaching the caller.
        System.Threading.Thread thread = new System.Threading.Thread(delegate()
        {
            try
            {
                body();
            }
            catch (Exception ex)
            {
                failure = ex;
            }
        });

        thread.Start();
        
        // Wait until the thread going to be closed.
        thread.Join();

        if (failure != null)
        {
            // Rethrowing resets the stack trace to this method.
            throw failure;
        }
    }
}
