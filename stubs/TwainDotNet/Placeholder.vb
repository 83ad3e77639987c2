' Stand-in placeholder for TwainDotNet (see README): filled from the callers in src/.
