' Stand-in placeholder for Telerik (see README): filled from the callers in src/.
