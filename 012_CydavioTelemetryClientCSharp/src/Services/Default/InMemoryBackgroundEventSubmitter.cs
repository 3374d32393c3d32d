/*
 * Queues events in memory and sends them in batches of 100 from a background thread. The thread
 * starts on the first submission and wakes every SendInterval seconds, or at once when a
 * SessionStarted event is queued. If a send still fails after MaxSendRetries, the loop stops and
 * later submissions are dropped. Dispose stops the loop, then flushes what remains once, without
 * retries.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Cydavio.Telemetry.Client.CSharp.Extensions;
using Cydavio.Telemetry.Client.CSharp.Models;
using Cydavio.Telemetry.DataContracts.Events;

namespace Cydavio.Telemetry.Client.CSharp.Services.Default
{
  public class InMemoryBackgroundEventSubmitter : IEventSubmitter, IDisposable
  {
    public InMemoryBackgroundEventSubmitter(IEventSender eventSender, TelemetryOptions options)
    {
      Sender = eventSender;
      _options = options;
      _queue = new ConcurrentQueue<Event>();
      _backgroundThread = new Thread(RunBackgroundLoop) { IsBackground = true };
      _stopLoopEvent = new AutoResetEvent(false);
      _forceFlushEvent = new AutoResetEvent(false);
      _stopFlushRetries = new CancellationTokenSource();
    }

    public IEventSender Sender { get; }

    private readonly TelemetryOptions _options;
    private readonly ConcurrentQueue<Event> _queue;
    private readonly Thread _backgroundThread;
    private readonly AutoResetEvent _stopLoopEvent;
    private CancellationTokenSource _stopFlushRetries;
    private AutoResetEvent _forceFlushEvent;
    private bool _disposed;
    private bool _stopped;


    public void Submit(Event @event)
    {
      if (_disposed || _stopped) return;
      // Once the loop has ended, _stopped is already set, so the early return above prevents a
      // second Start.
      if (!_backgroundThread.IsAlive) _backgroundThread.Start();
      _queue.Enqueue(@event);
      // Waking the loop sends the session start without waiting out a full interval.
      if (@event.Data is SessionStarted) _forceFlushEvent.Set();
    }

    public void Dispose()
    {
      if (_disposed) return;
      _stopped = true;
      if (_backgroundThread != null && _backgroundThread.IsAlive)
      {
        // Cancelling first makes a pending retry delay throw, and setting the event ends the wait,
        // so Join returns without sitting out the backoff.
        _stopFlushRetries.Cancel(); // cancel any retries
        _stopLoopEvent.Set(); // unblock wait
        _backgroundThread.Join();
      }
      // flush remaining items synchronously
      FlushAsync(false).GetAwaiter().GetResult();
      _stopFlushRetries?.Dispose();
      _disposed = true;
    }

    private void RunBackgroundLoop()
    {
      while (!_stopped)
      {
        // wait until option SendInterval and then flush
        var wait = WaitHandle.WaitAny(new []{_stopLoopEvent, _forceFlushEvent}, TimeSpan.FromSeconds(_options.SendInterval));
        if (wait == 0) break;
        try
        {
          var success = FlushAsync(true).GetAwaiter().GetResult();
          if (!success)
            // failed to send even with retries, stop
            _stopped = true;
        }
        catch (OperationCanceledException)
        {
          // retries aborted, stop
        }
      }
    }

    private async Task<bool> FlushAsync(bool allowRetries)
    {
      // dequeue and send in batches of 100 until everything is sent
      while (true)
      {
        var batch = _queue.Dequeue(100);
        if (batch.Count == 0) break;
        // retries with backoff
        var retries = 0;
        do
        {
          try
          {
            await Sender.SendAsync(batch).ConfigureAwait(false);
            break;
          }
          catch (Exception ex) when (ex is not OperationCanceledException)
          {
            if (!allowRetries) return false;

            //backoff and retry (Delay throws if the token is canceled)
            if (retries < _options.MaxSendRetries)
            {
              // The default delay in milliseconds is 1000·3^retries plus a random 100–1999. Retry
              // 0 waits 1.1–3.0 s, and retry 2 waits 9.1–11.0 s. A custom SendRetryDelay receives
              // the retry index.
              await Task.Delay(_options.SendRetryDelay?.Invoke(retries) ?? (1000 * (int)Math.Pow(3, retries) + new Random().Next(100, 2000)), _stopFlushRetries.Token);
              retries++;
            }
            else
              return false;
          }
        } while (allowRetries);
      }

      return true;
    }
  }
}
