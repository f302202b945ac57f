/*
 * Declares a migration: a check for whether it is needed, and the action that performs it.
 */
namespace LorviLin.SQLiteWrapper.Migrations
{
    public interface Migration
    {
        bool IsNotUpToDate();
        void Perform();
    }
}
