/*
 * Batches SQL command text into chunks and runs each chunk on a thread-pool worker against one
 * connection, then commits or rolls back everything in Flush. Callers call BeginTransaction, then
 * AppendCommand repeatedly, then Flush. AppendCommand hands the buffer to a worker once its piece
 * count reaches SingleTransactionMaxBuffer. Workers add affected rows to a shared total, queue any
 * exception, and lower a pending counter that Flush waits on before deciding.
 */
namespace velvaNex.Base.ProjectBase.Base
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Threading;

    public class MultiTransactionHandler : IDisposable
    {
        /// <summary>
        /// Summed from worker threads, so it is only changed through
        /// Interlocked.
        /// </summary>
        private int TotalTransactionCount = 0;

        private DBBaseClassbyMSSQL DBTransaction = null;

        /// <summary>
        /// Number of queued batches not yet finished; TriggerTransaction raises it, each worker
        /// lowers it in finally, and Flush waits for zero.
        /// </summary>
        private int TransactionFlag = 0;

        /// <summary>
        /// Belongs to this handler and is cleared by its constructor, so other handlers keep
        /// their own errors.
        /// </summary>
        private Queue<Exception> ErrorQueue = new Queue<Exception>();

        private StringBuilder CommandText = null;

        private int CurrTransactionIndex = 0;

        public MultiTransactionHandler(int paramSingleTransactionMaxBuffer)
        {
            // Each instance has its own connection.
            DBTransaction = new DBBaseClassbyMSSQL();
            this.CommandText = new StringBuilder();
            this.SingleTransactionMaxBuffer = paramSingleTransactionMaxBuffer;

            //除錯訊息先清除
            ErrorQueue.Clear();
        }

        /// <summary>
        /// 單一交易群組中的最大長度
        /// </summary>
        public int SingleTransactionMaxBuffer { get; set; }

        public void BeginTransaction()
        {
            DBTransaction.Base_BeginTransaction();
            // Resets the counters so the total returned by Flush covers only work since this call.
            TotalTransactionCount = 0;
            TransactionFlag = 0;
        }

        public void AppendCommand (string paramCommand, string parabTableName)
        {
            // Counts pieces split on semicolons; for example "A;B;" gives 3, so a trailing
            // semicolon adds one to the count.
            int LenCommandSQL = paramCommand.Split(';').Count();
            this.CommandText.Append(paramCommand);
            this.CurrTransactionIndex += LenCommandSQL== 0 ? 1 : LenCommandSQL;

            // With a limit of 100, an append that brings the count to 100 or more sends the whole
            // buffer at once and starts a fresh one.
            if(this.CurrTransactionIndex >= this.SingleTransactionMaxBuffer)
            {
                this.TriggerTransaction();
                this.ClearBuffer();
            }
        }

        private void TriggerTransaction ()
        {
            Interlocked.Increment(ref TransactionFlag);
            // The buffer is passed as a string snapshot, so the ClearBuffer call that follows in
            // AppendCommand does not change the queued batch.
            ThreadPool.QueueUserWorkItem(new WaitCallback(this.HandleTransaction), this.CommandText.ToString());

        }

        private void HandleTransaction(object paramCommand)
        {
            string CommandSQL = paramCommand.ToString();
            DBBaseClassbyMSSQL DB = DBTransaction;
            
            try
            {
                // Each batch runs in the transaction of the shared connection, so Flush's commit
                // or rollback covers it. The affected-row count goes to the shared total.
                Interlocked.Add(ref TotalTransactionCount, DB.Base_Transaction(paramCommand.ToString()));
            }
            catch (Exception ex)
            {
                // The lock guards the queue because several workers may fail at the same time.
                lock (ErrorQueue)
                {
                    ErrorQueue.Enqueue(ex);
                }
            }
            finally
            {
                Interlocked.Decrement(ref TransactionFlag);
                DB = null;
                CommandSQL = null;
            }
        }

        public void ClearBuffer ()
        {
            this.CommandText.Length = 0;
            this.CurrTransactionIndex = 0;
        }

        /// <summary>
        /// 清空緩衝區，並回傳異動筆數
        /// </summary>
        /// <returns></returns>
        public int Flush()
        {
            StringBuilder ErrorMessage = new StringBuilder();

            try
            {
                // Sends the remaining buffer as a last batch before waiting.
                this.TriggerTransaction();
                // Polls once a second until every queued batch has finished.
                while (TransactionFlag != 0)
                {
                    Thread.Sleep(1000);
                }

                if(ErrorQueue.Count > 0)
                {
                    //有錯誤發生
                    while (ErrorQueue.Count > 0)
                    {
                        ErrorMessage.AppendLine(ErrorQueue.Dequeue().Message);
                    }

                    // One failed batch rolls back the whole transaction, and the collected
                    // messages go into the thrown exception.
                    DBTransaction.Base_Rollback();
                    
                    throw new Exception("交易失敗，交易過程中發生錯誤，錯誤內容如下：\n\r" + ErrorMessage.ToString());
                    
                }
                else
                {
                    DBTransaction.Base_Commit();
                    return TotalTransactionCount;
                }
            }
            finally
            {
                // Runs after both commit and failure, leaving the buffer and error queue empty for
                // reuse.
                this.ClearBuffer();
                ErrorQueue.Clear();
            }
        }

        public void Dispose()
        {
            this.CommandText.Length = 0;
            this.CommandText = null;
            TotalTransactionCount = 0;
            TransactionFlag = 0;
            DBTransaction = null;
            ErrorQueue.Clear();
        }
    }
}
