/*
 * Runs an HttpListener on the caller's thread until a shutdown event is signalled. Each request
 * goes to the ProcessWebRequest event and then to the overridable ProcessRequest. Start blocks: it
 * adds the prefix, begins an asynchronous accept and waits on the event. Stop sets the event, and
 * Start's finally block then stops and closes the listener, clears it and closes the event.
 */
using System.Net;
using System.IO;
using System;
using System.Threading;
using System.Net.Sockets;
using PSVCore;
using PSVCore.Printing;

namespace PSVAgent4s
{
  public class HttpListen : PsvCoreBase
  {
    protected HttpListener Listener;

    private ManualResetEvent _ShutdownEvent;

    public HttpListen(ManualResetEvent ShutdownEvent)
    {
      _ShutdownEvent = ShutdownEvent;
    }

    protected bool IsStarted
    {
      get
      {
        if (Listener != null) return true;
        return false;
      }
    }

    public delegate void ProcessRequestDelegate(HttpListenerContext Context);
    public event ProcessRequestDelegate ProcessWebRequest;

    /// <summary>
    /// The object parameter matches the ParameterizedThreadStart signature; it is cast to the URL
    /// prefix string.
    /// </summary>
    public void Start(object param)
    {
      try
      {
        string StartURL = (string)param;

        if (IsStarted) return;
        if (Listener == null)
          Listener = new HttpListener();

        Listener.Prefixes.Add(StartURL);
        Listener.Start();
        Listener.BeginGetContext(WebRequestCallback, Listener);
        WaitHandle.WaitAny(new WaitHandle[] { _ShutdownEvent });
        //means you have received a signal to the shutdown event
        Listener.Stop();
      }
      catch (Exception ex)
      {
        TraceUtil.LogError(ex);
        this.Stop();

      }
      finally
      {
        if (Listener.IsListening)
        {
          Listener.Stop();
        }
        Listener.Close();
        Listener = null;
        _ShutdownEvent.Close();
      }
    }

    public void Stop()
    {
      // Does nothing before Start has created the listener.
      if (Listener == null) return;
      _ShutdownEvent.Set();
    }

    protected void WebRequestCallback(IAsyncResult result)
    {
      TraceUtil.TryLog(() =>
      {
        if (Listener == null) return;
        var context = Listener.EndGetContext(result);
        // The next accept begins before this request is handled, so a slow handler does not delay
        // later requests.
        Listener.BeginGetContext(WebRequestCallback, Listener);

        if (ProcessWebRequest != null)
        {
          ProcessWebRequest(context);
        }
        this.ProcessRequest(context);
      });
    }

    protected virtual void ProcessRequest(HttpListenerContext Context)
    {
    }

    /// <summary>
    /// Content-Length is set to the UTF-8 byte count, not the character count; for example, "é"
    /// counts as 2. Closing the stream finishes the response.
    /// </summary>
    public static void ResponseWrite(HttpListenerContext context, string output, string contentType)
    {
      HttpListenerResponse response = context.Response;
      byte[] buffer = System.Text.Encoding.UTF8.GetBytes(output);
      response.ContentType = contentType;
      response.ContentLength64 = buffer.Length;
      System.IO.Stream sout = response.OutputStream;
      sout.Write(buffer, 0, buffer.Length);
      sout.Close();
    }

    /// <summary>
    /// Returns the raw URL without its query string, e.g. "/status?x=1" gives "/status". When there
    /// is no '?', or it is the first character, the path is returned unchanged.
    /// </summary>
    public static string RequestController(HttpListenerContext context)
    {
      string path = context.Request.RawUrl;
      int pos = path.IndexOf("?");

      if (pos <= 0) return path;

      return path.Substring(0, pos);
    }
  }

}
