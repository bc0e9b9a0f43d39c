// Stand-in for the robot program that loads and runs the workflow: it creates Main and runs it to its end.
System.Activities.WorkflowInvoker.Invoke(new Working_with_files_and_folders.Main());
